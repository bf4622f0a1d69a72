/*
 * Sets up the site's configuration and hosting for tests that run the site in another application
 * domain. WebConfig rewrites two mapTo attributes of 029's Web.config so they point at the
 * recording test types below. InDomain writes that text to a temporary config file and creates a
 * chosen MarshalByRefObject in a new domain built on it. Hosted lays the site out in a folder and
 * serves it through ASP.NET, with WebHost as the entry point. WebHost turns each call into a
 * SimpleWorkerRequest, and its Notifications reads RecordingNotification's static list, which
 * exists once per domain, so the test domain has to ask the hosted one for it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Web;
using System.Web.Hosting;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;
using Jallavik.Cms.Notifications;

namespace Jallavik.Cms.Framework.Tests
{
    /// <summary>
    /// The site's configuration: 029's Web.config, with the request information (the HTTP request and
    /// SQL Server) and the notification object (SQL Server) mapped to the tests' classes below, and
    /// nothing else changed.
    /// </summary>
    public static class SiteConfig
    {
        /// <summary>
        /// Five folders above the test output folder: WebConfig reads 029's Web.config under it,
        /// and Hosted searches each of its subfolders for built parts.
        /// </summary>
        public static readonly string Root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));

        /// <summary>The build's configuration (Debug, Release): the name of the folder above net48.</summary>
        public static readonly string Configuration = Path.GetFileName(Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/', '\\')));

        /// <summary>
        /// Returns the text of 029's Web.config with each of two mapTo values replaced by a test
        /// type of this assembly; the file on disk is left as it is.
        /// </summary>
        public static string WebConfig()
        {
            string webConfig = File.ReadAllText(Path.Combine(Root, "029_JallavikCmsUXSiteWeb/Web.config"));
            // Each pair is the site's mapTo value and the test type's full name; the loop appends
            // this assembly's simple name, so the first becomes
            // mapTo="Jallavik.Cms.Framework.Tests.TestRequestInfo, " followed by that name.
            foreach (var inner in new[]
            {
                new[] { "Jallavik.Cms.BusinessObjects.RequestInformationManager, Jallavik.Cms.ObjectFactory", typeof(TestRequestInfo).FullName },
                new[] { "Jallavik.Cms.Notifications.Notification, Jallavik.Cms.BusinessObjects", typeof(RecordingNotification).FullName },
            })
            {
                string mapTo = "mapTo=\"" + inner[0] + "\"";
                // Failing when the value is absent keeps a changed Web.config from quietly leaving
                // the site's own types mapped.
                if (!webConfig.Contains(mapTo))
                {
                    throw new InvalidOperationException("Web.config maps nothing to " + inner[0]);
                }
                // Replace rewrites every occurrence of the attribute, not just the first.
                webConfig = webConfig.Replace(mapTo, "mapTo=\"" + inner[1] + ", " + typeof(SiteConfig).Assembly.GetName().Name + "\"");
            }
            return webConfig;
        }

        /// <summary>
        /// The site in an application domain of its own that reads the site's configuration (no
        /// System.Web host: under Mono that host takes over later ConfigurationManager reads).
        /// </summary>
        public static T InDomain<T>() where T : MarshalByRefObject
        {
            // A new name on each call, so domains created one after another never share or
            // overwrite a config file.
            string configFile = Path.Combine(Path.GetTempPath(), "014-site-" + Guid.NewGuid().ToString("N") + ".config");
            File.WriteAllText(configFile, WebConfig());
            // The new domain probes the same output folder as the test domain, so T's assembly and
            // the tests' types load there.
            var setup = new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = configFile };
            // The domain stays until the process ends: objects the factory handed out run timers, and
            // Mono 6.8 may crash unloading a domain whose timers still run.
            AppDomain domain = AppDomain.CreateDomain("site", null, setup);
            try
            {
                // T needs a constructor taking two strings, the root and then the configuration
                // name; because T is a MarshalByRefObject the caller gets a proxy, and each call
                // on it runs in the new domain.
                return (T)domain.CreateInstanceAndUnwrap(typeof(T).Assembly.FullName, typeof(T).FullName, false, 0, null, new object[] { Root, Configuration }, null, null);
            }
            finally
            {
                // The domain read its configuration as it started.
                File.Delete(configFile);
            }
        }

        /// <summary>
        /// The site as start.sh lays it out (its folder's files beside a bin/ of the built parts and the
        /// site's Web.config), served by ASP.NET in this process.
        /// </summary>
        public static WebHost Hosted(string dir)
        {
            Directory.CreateDirectory(Path.Combine(dir, "bin"));
            // Only the top-level files of the site folder are copied, and File.Copy without
            // overwrite throws if one already exists, so dir must not hold any of them yet.
            foreach (string file in Directory.GetFiles(Path.Combine(Root, "029_JallavikCmsUXSiteWeb")))
            {
                File.Copy(file, Path.Combine(dir, Path.GetFileName(file)));
            }
            // Overwrites the copied Web.config with the rewritten text.
            File.WriteAllText(Path.Combine(dir, "Web.config"), WebConfig());
            // DLLs come first from each part's src/bin/<configuration>/net48 that exists, then
            // from the test output folder. Copies overwrite, so for a name found in several places
            // the last copy wins, and the test output folder, coming last, wins over every part.
            foreach (string file in Directory.GetDirectories(Root).Select(part => Path.Combine(part, "src", "bin", Configuration, "net48")).Where(Directory.Exists)
                .Concat(new[] { AppDomain.CurrentDomain.BaseDirectory }).SelectMany(folder => Directory.GetFiles(folder, "*.dll")))
            {
                File.Copy(file, Path.Combine(dir, "bin", Path.GetFileName(file)), true);
            }
            // ASP.NET creates its own application domain for dir and returns a proxy; WebHost's
            // type is found there through the copied bin, which is why the test output's DLLs are
            // copied as well.
            var host = (WebHost)ApplicationHost.CreateApplicationHost(typeof(WebHost), "/", dir);
            // Start runs in the hosted domain, before any request is processed.
            host.Start(Root, Configuration);
            return host;
        }
    }

    /// <summary>The site's request: user 42 (session 7), content language 1033.</summary>
    public class TestRequestInfo : IRequestInfoProvider
    {
        public EkRequestInformation GetRequestInformation()
        {
            return new EkRequestInformation { UserId = 42, CallerId = 42, UniqueId = 7, ContentLanguage = 1033, SitePath = "/" };
        }
    }

    /// <summary>Keeps the notifications handed to it (the site's object works over SQL Server).</summary>
    public class RecordingNotification : INotification
    {
        /// <summary>
        /// Static, so every instance in a domain appends to one list; each application domain has
        /// its own list, which the test domain reads through WebHost.Notifications.
        /// </summary>
        public static readonly List<string> Calls = new List<string>();

        public EkRequestInformation RequestInformation { get; set; }

        public bool IsNotificationReplyMessagePrepended { get; set; }

        public bool IsDisableNotificationOfServicePackUpdate { get; set; }

        public void Send(NotificationMessageData notificationMessage)
        {
            Calls.Add("Send " + notificationMessage.Subject);
        }

        public void Send(ActivityData activity)
        {
            // RequestInformation must be set before this overload is called, since the entry reads
            // its UserId.
            Calls.Add("Send activity " + activity.Id + " type " + activity.ActivityTypeId + " '" + activity.Message + "' for user " + RequestInformation.UserId);
        }

        public void ProcessActivityReply(Guid activityGuid, string reply, string fromEmail)
        {
            Calls.Add("Reply " + activityGuid + " '" + reply + "' from " + fromEmail);
        }

        public void ProcessActivityReply(Guid activityGuid, string reply, string fromEmail, byte[] document, string documentName)
        {
            // The document must not be null, because its length goes into the entry; the same
            // holds for the group overload below.
            Calls.Add("Reply " + activityGuid + " '" + reply + "' from " + fromEmail + " with " + documentName + " (" + document.Length + " bytes)");
        }

        public void ProcessGroupEmail(long communityGroupId, string message, string fromEmail)
        {
            Calls.Add("Group " + communityGroupId + " '" + message + "' from " + fromEmail);
        }

        public void ProcessGroupEmail(long communityGroupId, string message, string fromEmail, byte[] document, string documentName)
        {
            Calls.Add("Group " + communityGroupId + " '" + message + "' from " + fromEmail + " with " + documentName + " (" + document.Length + " bytes)");
        }
    }

    /// <summary>Requests to the hosted site, in its application domain.</summary>
    public class WebHost : MarshalByRefObject
    {
        public void Start(string root, string configuration)
        {
            Jallavik.Cms.Tests.BuiltParts.Find(root, configuration);
        }

        public string Get(string page, string query)
        {
            var output = new StringWriter();
            // Runs the request through ASP.NET on this thread; the response the worker request
            // writes goes to output, which is returned as text.
            HttpRuntime.ProcessRequest(new Request(page, query, "GET", null, null, output));
            return output.ToString();
        }

        /// <summary>A SOAP 1.1 call: the envelope around the body, and the answer's envelope.</summary>
        public string Soap(string page, string action, string body)
        {
            var output = new StringWriter();
            // The body is placed unescaped between the Body tags, so it must already be the XML of
            // the call.
            string envelope = "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>" + body + "</soap:Body></soap:Envelope>";
            // There is no query string; the action becomes the SOAPAction header and the envelope
            // becomes the POST body.
            HttpRuntime.ProcessRequest(new Request(page, string.Empty, "POST", action, envelope, output));
            return output.ToString();
        }

        public string[] Notifications()
        {
            // ToArray copies the list, and the array crosses the domain boundary by value.
            return RecordingNotification.Calls.ToArray();
        }

        public override object InitializeLifetimeService()
        {
            // A null lease keeps the proxy alive as long as the domain, so it doesn't expire
            // between a test's calls.
            return null;
        }

        /// <summary>
        /// Adds to SimpleWorkerRequest a chosen verb, a SOAPAction header and a preloaded body.
        /// </summary>
        private class Request : SimpleWorkerRequest
        {
            private readonly string verb;
            private readonly string action;
            private readonly byte[] body;

            public Request(string page, string query, string verb, string action, string body, TextWriter output)
                : base(page, query, output)
            {
                this.verb = verb;
                this.action = action;
                // A null body becomes an empty array, so Content-Length reads 0. The length is
                // counted in UTF-8 bytes, so a body of "é" is one character but two bytes.
                this.body = body == null ? new byte[0] : System.Text.Encoding.UTF8.GetBytes(body);
            }

            public override string GetHttpVerbName()
            {
                return verb;
            }

            public override string GetKnownRequestHeader(int index)
            {
                // Only POST requests get a content type and length; GET falls through to the base
                // request's headers.
                if (verb == "POST" && index == HeaderContentType)
                {
                    return "text/xml; charset=utf-8";
                }
                if (verb == "POST" && index == HeaderContentLength)
                {
                    return body.Length.ToString();
                }
                return base.GetKnownRequestHeader(index);
            }

            public override string GetUnknownRequestHeader(string name)
            {
                // The action is quoted as SOAP 1.1 writes the header: an action urn:x gives
                // "urn:x".
                return name == "SOAPAction" && action != null ? "\"" + action + "\"" : base.GetUnknownRequestHeader(name);
            }

            public override string[][] GetUnknownRequestHeaders()
            {
                // With an action, SOAPAction is the only unknown header reported; without one, the
                // base list is kept.
                return action == null ? base.GetUnknownRequestHeaders() : new[] { new[] { "SOAPAction", "\"" + action + "\"" } };
            }

            public override byte[] GetPreloadedEntityBody()
            {
                // The whole body is handed over at once, and the next override marks it complete,
                // so ASP.NET has nothing further to read from the request.
                return body;
            }

            public override bool IsEntireEntityBodyIsPreloaded()
            {
                return true;
            }
        }
    }
}
