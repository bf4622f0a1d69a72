/*
 * Runs a small HTTP server for tests on a loopback port, on a background thread, and records each
 * request before answering it. The constructor asks the OS for a free port by binding a
 * TcpListener to port 0, then releases the port and starts the HttpListener on it. Serve loops
 * until the listener stops. It stores each request in Requests and sends back the status and JSON
 * body that Respond gives. Requests is shared between the serving thread and the test thread, and
 * both Serve and Last lock on the list. Dispose closes the listener, which ends the loop.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace Jallavik.Tests
{
    /// <summary>One request as the loopback server received it.</summary>
    public class ReceivedRequest
    {
        public string Method;
        public string PathAndQuery;
        public string ContentType;
        public string Body;
    }

    /// <summary>
    /// A small HTTP server on 127.0.0.1 and a free port: records every request and answers it with
    /// what Respond returns (status, JSON body).
    /// </summary>
    public sealed class LoopbackServer : IDisposable
    {
        private readonly HttpListener listener = new HttpListener();
        private readonly Thread thread;

        public readonly List<ReceivedRequest> Requests = new List<ReceivedRequest>();

        /// <summary>
        /// Runs on the serving thread after the request is recorded. A null body in the result is
        /// sent as an empty body (see the GetBytes call).
        /// </summary>
        public Func<ReceivedRequest, Tuple<int, string>> Respond = r => Tuple.Create(200, "{}");

        public string Url { get; }

        public LoopbackServer()
        {
            // Port 0 makes the OS pick a free port. The probe is stopped so that HttpListener can
            // bind that port.
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            // HttpListener prefixes must end in "/".
            Url = "http://127.0.0.1:" + port + "/";
            listener.Prefixes.Add(Url);
            listener.Start();
            // A background thread does not keep the process alive once the tests finish.
            thread = new Thread(Serve) { IsBackground = true };
            thread.Start();
        }

        private void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                // GetContext blocks until a request arrives. After Dispose closes the listener it
                // throws, and the catch ends the loop.
                try { context = listener.GetContext(); } catch { return; }
                var received = new ReceivedRequest
                {
                    Method = context.Request.HttpMethod,
                    PathAndQuery = context.Request.Url.PathAndQuery,
                    ContentType = context.Request.ContentType,
                    Body = new StreamReader(context.Request.InputStream, Encoding.UTF8).ReadToEnd()
                };
                lock (Requests) Requests.Add(received);
                var answer = Respond(received);
                var bytes = Encoding.UTF8.GetBytes(answer.Item2 ?? string.Empty);
                context.Response.StatusCode = answer.Item1;
                context.Response.ContentType = "application/json; charset=utf-8";
                // The length is set before the body is written, so the response is sent with a
                // fixed Content-Length.
                context.Response.ContentLength64 = bytes.Length;
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
            }
        }

        public ReceivedRequest Last
        {
            // Throws ArgumentOutOfRangeException before the first request, because the index is
            // then Count - 1 = -1.
            get { lock (Requests) return Requests[Requests.Count - 1]; }
        }

        public void Dispose()
        {
            listener.Close();
        }
    }
}
