/*
 * Reports whether a service URL has a listener and caches each answer per URL for five minutes in
 * a static dictionary. GetHttpServiceStatus fetches the URL over HTTP and treats a non-empty body
 * as Listening. GetServiceStatus extracts host and port from the URL and tries a TCP connection.
 * Both methods read the shared cache first and write through AddToCache, which stamps each entry
 * with the current UTC time.
 */
using System;
using System.Collections.Generic;

using System.Net;
using System.Net.Sockets;
using System.IO;

namespace Jallavik.FileSync.Common
{
    public static class WcfServiceValidator
    {
        /// <summary>
        /// UnknownAsParseError is stored when host and port cannot be read from the URL, and
        /// Unknown for socket errors not mapped to NotListening.
        /// </summary>
        public enum ListenerStatus
        {
            UnknownAsParseError = -1,
            Unknown = 0,
            NotListening = 1,
            Listening = 2
        }

        public class ListenerDetail
        {
            public ListenerStatus Status { get; set; }
            public DateTime? DetailUpdateTime { get; set; }
        }

        /// <summary>
        /// Keys are the URL strings exactly as passed, compared case-sensitively, so differently
        /// written forms of one address get separate entries.
        /// </summary>
        private static Dictionary<string, ListenerDetail> _listenerStatusCache = new Dictionary<string, ListenerDetail>();
        private static object _listenerStatusCacheSyncLock = new object();

        /// <summary>
        /// Updates an existing entry in place or adds a new one, and returns the status so that
        /// callers can return the call directly.
        /// </summary>
        private static ListenerStatus AddToCache(string serverUrl, ListenerStatus status)
        {
            lock(_listenerStatusCacheSyncLock)
            {
                if(_listenerStatusCache.ContainsKey(serverUrl))
                {
                    _listenerStatusCache[serverUrl].DetailUpdateTime = DateTime.UtcNow;
                    _listenerStatusCache[serverUrl].Status = status;
                }
                else
                {
                    ListenerDetail ld = new ListenerDetail();
                    ld.DetailUpdateTime = DateTime.UtcNow;
                    ld.Status = status;

                    _listenerStatusCache.Add(serverUrl, ld);
                }
            }
            return status;
        }

        public static ListenerStatus GetHttpServiceStatus(string serverUrl)
        {
            lock(_listenerStatusCacheSyncLock)
            {
                if(_listenerStatusCache.ContainsKey(serverUrl))
                {
                    ListenerDetail detail = _listenerStatusCache[serverUrl];
                    // An entry is fresh for five minutes after its last write: one written at
                    // 10:00 is returned at 10:04 and probed again at 10:06.
                    if(detail.DetailUpdateTime != null && ((DateTime.UtcNow - detail.DetailUpdateTime.Value).TotalMinutes < 5))
                    {
                        // 5 minute caching for better response time.
                        return detail.Status;
                    }
                }
            }

            // The lock is released before the request, so two threads can probe the same URL at
            // once, and the later write wins.
            WebClient client = new WebClient();
            client.Headers.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.2; .NET CLR 1.0.3705;)");
            Stream data = null;
            StreamReader reader = null;
            string s = null;

            try
            {
                // OpenRead throws WebException when the request fails; nothing here catches it, so
                // it reaches the caller and no status is cached.
                data = (Stream)client.OpenRead(serverUrl);
                reader = new StreamReader(data);
                s = reader.ReadToEnd();
                if(string.IsNullOrEmpty(s))
                {
                    return AddToCache(serverUrl, ListenerStatus.NotListening);
                }

                return AddToCache(serverUrl, ListenerStatus.Listening);
            }
            finally
            {
                if(data != null)
                    data.Close();
                if(reader != null)
                    reader.Close();
            }
        }

        [Obsolete("For some weird reason, this always shows a service as operational now.")]
        public static ListenerStatus GetServiceStatus(string serverUrl)
        {
            if(_listenerStatusCache.ContainsKey(serverUrl))
            {
                ListenerDetail detail = _listenerStatusCache[serverUrl];
                if(detail.DetailUpdateTime != null && ((DateTime.UtcNow - detail.DetailUpdateTime.Value).TotalMinutes < 5))
                {

                    // 5 minute caching for better response time.
                    return detail.Status;
                }
            }

            int location = serverUrl.IndexOf("://");
            string targetBit = serverUrl.Substring(location + 3, serverUrl.Length - (location + 3));
            location = targetBit.IndexOf("/");
            if(location >= 0)
            {
                targetBit = targetBit.Substring(0, location);
            }
            if(string.IsNullOrEmpty(targetBit))
            {
                return AddToCache(serverUrl, ListenerStatus.UnknownAsParseError);
            }

            string[] serverComponents = targetBit.Split(new char[] { ':' });
            if(serverComponents == null || serverComponents.Length < 2)
            {
                return AddToCache(serverUrl, ListenerStatus.UnknownAsParseError);
            }

            string host = serverComponents[0];
            int port = 0;
            if(!int.TryParse(serverComponents[1], out port))
            {
                return AddToCache(serverUrl, ListenerStatus.UnknownAsParseError);
            }

            // Host and port parsed; check whether something is listening there.
            Socket s = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);

            try
            {
                s.Connect(host, port);
                byte[] bogusArray = new byte[1];
                s.Send(bogusArray);
                if(s.Connected)
                {
                    return AddToCache(serverUrl, ListenerStatus.Listening);
                }
                else
                {
                    return AddToCache(serverUrl, ListenerStatus.NotListening);
                }
            }
            catch(SocketException e)
            {
                // Error code 10061 is cached as NotListening, and every other socket error as
                // Unknown.
                if(e.ErrorCode == 10061)
                {
                    return AddToCache(serverUrl, ListenerStatus.NotListening);
                }
                else
                {
                    return AddToCache(serverUrl, ListenerStatus.Unknown);
                }
            }
            finally
            {
                if(s != null)
                {
                    s.Close();
                }
            }
        }
    }
}
