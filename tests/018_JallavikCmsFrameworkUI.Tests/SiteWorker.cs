/*
 * Runs one HTTP request through the ASP.NET runtime of the current application domain and captures
 * the answer for tests. Send splits the path from the query and the header lines from the body,
 * builds a SiteWorker, hands it to HttpRuntime.ProcessRequest and blocks on Done for up to two
 * minutes. The runtime reads the request through the Get overrides and writes status and headers
 * into the shared SiteResponse and body bytes into an in-memory stream. EndOfRequest copies that
 * stream into Response.Body and only then signals Done, so the response is whole once Send returns
 * it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Web;
using System.Web.Hosting;

namespace Jallavik.Cms.Tests.Site
{
    /// <summary>
    /// A request of the site at "/": the headers and body it is given, the response it gets. (One
    /// source, built into the test projects of 018, 013, 017 and 002.)
    /// </summary>
    public class SiteWorker : SimpleWorkerRequest
    {
        private readonly string verb, path, query;
        private readonly byte[] body;
        /// <summary>
        /// Header names are compared case-insensitively, so the runtime's lookups by name match
        /// whatever casing the test wrote.
        /// </summary>
        private readonly Dictionary<string, string> headers = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private readonly MemoryStream output = new MemoryStream();
        /// <summary>
        /// Starts unset; only EndOfRequest sets it, and it then stays set.
        /// </summary>
        public readonly ManualResetEvent Done = new ManualResetEvent(false);
        public readonly SiteResponse Response = new SiteResponse();

        /// <summary>
        /// Sends a request through the site of this domain: "Name: value" headers, then, after an
        /// empty string, the body (a form's fields, or a multipart body).
        /// </summary>
        public static SiteResponse Send(string verb, string pathAndQuery, string[] headersAndBody)
        {
            // A count of 2 keeps any later '?' in the query: "/a.aspx?x=1?y" gives the path
            // "/a.aspx" and the query "x=1?y".
            string[] parts = pathAndQuery.Split(new[] { '?' }, 2);
            // The first empty string ends the headers; with none, every entry is a header and the
            // body is empty.
            int blank = Array.IndexOf(headersAndBody, string.Empty);
            // Body lines after the blank are rejoined with CRLF and UTF-8 encoded: {"A: 1", "",
            // "x=1", "y"} gives the header "A: 1" and the body "x=1\r\ny".
            var worker = new SiteWorker(verb, parts[0], parts.Length > 1 ? parts[1] : string.Empty,
                blank < 0 ? headersAndBody : headersAndBody.Take(blank).ToArray(),
                blank < 0 ? new byte[0] : Encoding.UTF8.GetBytes(string.Join("\r\n", headersAndBody.Skip(blank + 1))));
            // The wait below covers a request that is still running when this call returns.
            HttpRuntime.ProcessRequest(worker);
            // 120000 ms is two minutes; the exception names the verb and the path that timed out.
            if (!worker.Done.WaitOne(120000))
            {
                throw new TimeoutException(verb + " " + pathAndQuery);
            }
            return worker.Response;
        }

        /// <summary>
        /// Every header needs a ':', or nameValue[1] throws; a repeated name keeps its last value.
        /// </summary>
        public SiteWorker(string verb, string path, string query, string[] headers, byte[] body)
            : base(path.TrimStart('/'), query, TextWriter.Null)
        {
            this.verb = verb;
            this.path = path;
            this.query = query;
            this.body = body;
            foreach (string header in headers)
            {
                string[] nameValue = header.Split(new[] { ':' }, 2);
                this.headers[nameValue[0].Trim()] = nameValue[1].Trim();
            }
            // Content-Length always follows the body and replaces any given value: "0" for an
            // empty body.
            this.headers["Content-Length"] = body.Length.ToString();
        }

        public override string GetHttpVerbName() { return verb; }
        public override string GetUriPath() { return path; }
        public override string GetFilePath() { return path; }
        public override string GetPathInfo() { return string.Empty; }
        /// <summary>
        /// The '?' is added back only when the query is non-empty.
        /// </summary>
        public override string GetRawUrl() { return path + (query.Length > 0 ? "?" + query : string.Empty); }
        public override byte[] GetPreloadedEntityBody() { return body; }
        /// <summary>
        /// The whole body is handed over preloaded, so the runtime asks for nothing more from the
        /// request stream.
        /// </summary>
        public override bool IsEntireEntityBodyIsPreloaded() { return true; }

        public override string GetKnownRequestHeader(int index)
        {
            string value;
            return headers.TryGetValue(GetKnownRequestHeaderName(index), out value) ? value : null;
        }

        public override string GetUnknownRequestHeader(string name)
        {
            string value;
            return headers.TryGetValue(name, out value) ? value : null;
        }

        public override string[][] GetUnknownRequestHeaders()
        {
            // A header counts as unknown only when it has no known index, so each header is
            // reported through one path.
            return headers.Where(h => GetKnownRequestHeaderIndex(h.Key) < 0).Select(h => new[] { h.Key, h.Value }).ToArray();
        }

        public override void SendStatus(int statusCode, string statusDescription) { Response.Status = statusCode; }
        /// <summary>
        /// Headers are kept as "Name: value" strings, the form Header and Cookies parse.
        /// </summary>
        public override void SendKnownResponseHeader(int index, string value) { Response.Headers.Add(GetKnownResponseHeaderName(index) + ": " + value); }
        public override void SendUnknownResponseHeader(string name, string value) { Response.Headers.Add(name + ": " + value); }
        public override void SendResponseFromMemory(byte[] data, int length) { output.Write(data, 0, length); }

        public override void SendResponseFromFile(string filename, long offset, long length)
        {
            byte[] file = File.ReadAllBytes(filename);
            // A negative length means up to the end of the file: offset 10 in a 100-byte file
            // writes 90 bytes.
            output.Write(file, (int)offset, (int)(length < 0 ? file.Length - offset : length));
        }

        public override void FlushResponse(bool finalFlush)
        {
            // Earlier flushes leave their bytes in the stream; only the final one ends the
            // request.
            if (finalFlush)
            {
                EndOfRequest();
            }
        }

        public override void EndOfRequest()
        {
            // The body is set before Done is signalled, so the thread waiting in Send reads the
            // full body.
            Response.Body = output.ToArray();
            Done.Set();
        }
    }

    /// <summary>
    /// Serializable lets the response be copied by value across an application domain boundary.
    /// </summary>
    [Serializable]
    public class SiteResponse
    {
        /// <summary>
        /// Stays 0 until SendStatus runs; Body stays empty until EndOfRequest.
        /// </summary>
        public int Status;
        public List<string> Headers = new List<string>();
        public byte[] Body = new byte[0];

        public string Text { get { return Encoding.UTF8.GetString(Body); } }

        public string Header(string name)
        {
            // The match is case-insensitive on "name: " and returns null with no match: "Location:
            // /x" gives "/x".
            return Headers.Where(h => h.StartsWith(name + ": ", StringComparison.OrdinalIgnoreCase)).Select(h => h.Substring(name.Length + 2)).FirstOrDefault();
        }

        /// <summary>A hidden field of the page (its view state, its event validation), URL-encoded to be posted back.</summary>
        public string Field(string name)
        {
            // The pattern needs name, id and value in that order with the same name; with no match
            // the group is empty and an empty string comes back.
            return HttpUtility.UrlEncode(HttpUtility.HtmlDecode(System.Text.RegularExpressions.Regex.Match(Text, "name=\"" + name + "\" id=\"" + name + "\" value=\"([^\"]*)\"").Groups[1].Value));
        }

        /// <summary>The cookies the response sets, as a Cookie header sends them back.</summary>
        public string Cookies
        {
            // Keeps the name=value before each first ';': "Set-Cookie: a=1; path=/" and
            // "Set-Cookie: b=2" give "Cookie: a=1; b=2", and no cookies give "Cookie: ".
            get { return "Cookie: " + string.Join("; ", Headers.Where(h => h.StartsWith("Set-Cookie: ")).Select(h => h.Substring(12).Split(';')[0])); }
        }
    }
}
