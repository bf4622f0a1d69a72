/*
 * Supplies the shared WCF setup for service clients: the endpoint URL, a WSHttpBinding, and an
 * endpoint address that carries a custom header. The URL joins BaseUrl, which defaults to the
 * request's ServicesPath, with the file name each subclass passes to the constructor.
 * ServiceHeader writes the authentication token, language id and preview flag into that header on
 * the client. Inside a running service operation, ReadCurrentHeader parses them back. Binding and
 * Address build new objects on every read, so they always reflect the current property values.
 */
using System;
using System.Linq;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Configuration;
using System.Xml;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Services
{
    public abstract class ServiceClient : IServiceClient
    {

        protected ServiceClient(string serviceFileName)
        {
            this.ServiceFileName = serviceFileName;
        }

        private EkRequestInformation _requestInfo;
        public EkRequestInformation RequestInformation
        {
            get
            {
                // Fetched once from the request-info provider and then reused. ConnectionString is
                // overwritten on every read, including on an object assigned through the setter.
                if (_requestInfo == null)
                {
                    _requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                }
                _requestInfo.ConnectionString = "";
                return _requestInfo;
            }
            set
            {
                _requestInfo = value;
            }
        }

        private string _baseUrl;
        public string BaseUrl
        {
            get
            {
                // Filled from RequestInformation on first read unless a value has been set. Any
                // value set here takes precedence over ServicesPath.
                if (_baseUrl == null)
                {
                    _baseUrl = RequestInformation.ServicesPath;
                }
                return _baseUrl;
            }
            set
            {
                _baseUrl = value;
            }
        }

        /// <summary>
        ///     Get the host portion of our webservices URL.
        /// </summary>
        /// <param name="appPath"></param>
        /// <returns></returns>
        private string GetCleanHostFromWsPath(string appPath)
        {
            return ConfigurationManager.AppSettings["WSPath"].ToLower()
                .Replace("https://", string.Empty)
                .Replace("http://", string.Empty)
                .Replace(appPath.ToLower(), string.Empty)
                .Replace("servercontrolws.asmx", string.Empty);
        }

        protected string ServiceFileName { get; set; }

        protected string Url
        {
            get
            {
                if (String.IsNullOrEmpty(this.ServiceFileName))
                    throw new InvalidOperationException("ServiceFileName must be set before performing this action.");

                // The two parts are joined with no separator, so BaseUrl has to end with the
                // separator the file name needs.
                return BaseUrl + this.ServiceFileName;
            }
        }

        protected Binding Binding
        {
            get
            {
                WSHttpBinding b = null;
                if (BaseUrl.Contains("https://"))
                {
                    b = new WSHttpBinding(SecurityMode.Transport, false);
                    // The binding's own transport security is set in place (Mono's WSHttpSecurity has no Transport setter).
                    b.Security.Transport.ClientCredentialType = HttpClientCredentialType.None;
                    b.Security.Transport.ProxyCredentialType = HttpProxyCredentialType.None;
                    b.Security.Transport.Realm = "";
                }
                else
                {
                    b = new WSHttpBinding(SecurityMode.None, false);
                }
                // Raises the limits to 10,000,000 bytes per message, 2,048,000 characters per
                // string and Int32.MaxValue array elements. Messages over these limits fail to be
                // read.
                b.MaxReceivedMessageSize = 10000000;
                b.ReaderQuotas.MaxStringContentLength = 2048000;
                b.ReaderQuotas.MaxArrayLength = Int32.MaxValue;

                return b;
            }
        }

        /// <summary>
        /// The header captures the token, language and preview values present when Address is read,
        /// so those properties must be set before this is used.
        /// </summary>
        protected virtual EndpointAddress Address
        {
            get
            {
                // Now supporting custom header
                return new EndpointAddress(
                    new Uri(Url), 
                    new AddressHeader[] { 
                        new ServiceHeader()
                        { 
                            AuthenticationToken = AuthenticationToken,
                            LanguageId = LanguageId ,
                            InPreviewMode =InPreviewMode 
                        }
                    });
            }
        }

        public virtual string AuthenticationToken
        {
            get;
            set;
        }

        public virtual int LanguageId
        {
            get;
            set;
        }

        public virtual bool InPreviewMode
        {
            get;
            set;
        }


    }

    /// <summary>
    /// A custom address header named "ServiceHeader" in the "Jallavik.Cms" namespace;
    /// ReadCurrentHeader looks it up by exactly these two strings.
    /// </summary>
    public class ServiceHeader : AddressHeader
    {
        public string AuthenticationToken
        {
            get;
            set;
        }

        public int LanguageId
        {
            get;
            set;
        }

        public bool InPreviewMode
        {
            get;
            set;
        }

        public override string Namespace
        {
            get
            {
                return "Jallavik.Cms";
            }
        }

        public override string Name
        {
            get
            {
                return "ServiceHeader";
            }
        }

        /// <summary>
        /// Writes three child elements in a fixed order, and ReadCurrentHeader reads them back in
        /// that same order. The flag is written as "1" or "0", both valid xs:boolean values for
        /// ReadElementContentAsBoolean.
        /// </summary>
        protected override void OnWriteAddressHeaderContents(XmlDictionaryWriter writer)
        {
            writer.WriteElementString("AuthenticationToken", this.AuthenticationToken);
            writer.WriteElementString("LanguageId", this.LanguageId.ToString());
            writer.WriteElementString("InPreviewMode", this.InPreviewMode ? "1" : "0");
        }

        /// <summary>
        /// Returns null outside a WCF operation and a header with default values when no matching
        /// header is found. If parsing throws, the error is logged and whatever was read before it
        /// is returned.
        /// </summary>
        public static ServiceHeader ReadCurrentHeader()
        {
            ServiceHeader output = null;

            try
            {
                if (OperationContext.Current != null)
                {
                    output = new ServiceHeader();

                    MessageHeaders mh = OperationContext.Current.IncomingMessageHeaders;

                    int myHeaderPosition = mh.FindHeader("ServiceHeader", "Jallavik.Cms");

                    if (myHeaderPosition > 0)
                    {
                        XmlReader headerReader = mh.GetReaderAtHeader(myHeaderPosition);

                        if (headerReader != null)
                        {
                            // Moves from the ServiceHeader element onto its first child, so the
                            // three reads start at AuthenticationToken.
                            headerReader.Read();

                            output.AuthenticationToken = headerReader.ReadElementString("AuthenticationToken");
                            output.LanguageId = headerReader.ReadElementContentAsInt("LanguageId", "Jallavik.Cms");
                            output.InPreviewMode = headerReader.ReadElementContentAsBoolean("InPreviewMode", "Jallavik.Cms");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Log.WriteError(ex);
            }

            return output;
        }
    }

}
