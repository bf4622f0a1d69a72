namespace Jallavik.IISPipeline.Handlers {
    using System;
    using System.Web;
    using System.Web.SessionState;
    using System.IO;
    using System.Linq;
    using Jallavik.ASM.FileHandler;
    using Jallavik.ASM.BrameRia;
    using Jallavik.Cms;
    using System.Collections.Generic;
    using System.Collections.Specialized;

    public class StaticFileHandler : IHttpHandler {
        #region private members

        #region Struct Members
        private const string MULTIPART_BOUNDARY = "<q1w2e3r4t5y6u7i8o9p0>";
        private const string MULTIPART_CONTENTTYPE = @"multipart/byteranges; boundary=<q1w2e3r4t5y6u7i8o9p0>";
        private const string DEFAULT_CONTENTTYPE = "application/octet-stream";
        private const string HTTP_HEADER_ACCEPT_RANGES = "Accept-Ranges";
        private const string HTTP_HEADER_ACCEPT_RANGES_BYTES = "bytes";
        private const string HTTP_HEADER_CONTENT_TYPE = "Content-Type";
        private const string HTTP_HEADER_CONTENT_RANGE = "Content-Range";
        private const string HTTP_HEADER_CONTENT_LENGTH = "Content-Length";
        private const string HTTP_HEADER_ENTITY_TAG = "ETag";
        private const string HTTP_HEADER_LAST_MODIFIED = "Last-Modified";
        private const string HTTP_HEADER_RANGE = "Range";
        private const string HTTP_METHOD_HEAD = "HEAD";

        private static AdaptiveImageProcessor adaptiveImageProcessor = new AdaptiveImageProcessor();

        #endregion

        #region Response Headers member

        // Keep a copy internally to prevent circular references on accessing Response.Headers
        NameValueCollection InternalResponseHeaders = new NameValueCollection();

        #endregion

        #region Ranged Response Members

        /// <summary>
        /// Indicates if a range has been requested
        /// </summary>
        public bool IsMultipartRequest { get; private set; }
        public bool IsRangeRequest { get; private set; }
        public long[] StartRangeBytes { get; private set; }
        public long[] EndRangeBytes { get; private set; }
        #endregion

        #endregion

        bool IHttpHandler.IsReusable {
            get {
                return false;
            }
        }

        public virtual int BufferSize {
            get {
                return 10 * 1024;
            }
        }

        private FileInfo InternalRequestedFileInfo { get; set; }

        private string InternalRequestedFileMimeType { get; set; }

        static StaticFileHandler() {

        }



        private byte[] getBytes(string filename, HttpContext ctxt) {
           
            
            byte[] fileBytes = null;
            if (Jallavik.Storage.StorageClient.Context.File.Exists(filename)) {
                fileBytes = Jallavik.Storage.StorageClient.Context.File.DownloadByteArray(filename);
            } else if (!LoadBalanceRequestFile.isLoadBalanceFileRequest(ctxt)) {
                fileBytes = LoadBalanceRequestFile.GetFileFromNetwork(ctxt);

                
            }
            return fileBytes;
        }

        private bool setResponseHeaders(FileInfo fi, HttpContext ctxt, string filename, string AssetFileName) {

            ctxt.Response.Cookies.Clear();
            ctxt.Response.ClearHeaders();
            ctxt.Response.AddHeader("Cache-Control", " no-store, no-cache ");
            ctxt.Response.AppendHeader( HTTP_HEADER_ACCEPT_RANGES, HTTP_HEADER_ACCEPT_RANGES_BYTES );
            ctxt.Response.ContentType = _GetMimeMapping(filename);

            if (fi.Exists) {
                if (ctxt.Request.Headers["If-Modified-Since"] == fi.LastWriteTime.ToString("r")) {
                    ctxt.Response.StatusCode = 304;
                    ctxt.Response.SuppressContent = true;
                    return true;
                }
            }

            try {
                if (fi.Exists) {
                    ctxt.Response.Cache.SetLastModified(fi.LastWriteTime);
                } else {
                    ctxt.Response.Cache.SetLastModified(DateTime.UtcNow);
                }
            } catch (Exception) {
                ctxt.Response.Cache.SetLastModified(DateTime.UtcNow);
            }
            ctxt.Response.Cache.SetCacheability(HttpCacheability.Public);
            if (!string.IsNullOrEmpty(AssetFileName)) {

                ctxt.Response.Headers.Remove("Content-Disposition");
                ctxt.Response.AppendHeader("Content-Disposition", "inline; filename=\"" + AssetFileName + "\"");
            }

            return false;//should not early return
        }

        private string getAssetFileName(string filename, HttpContext ctxt) {
            string AssetFileName = "";

            if (filename.ToLower().Contains(@"\privateassets") && !filename.ToLower().Contains(@"\thumb_") && !filename.ToLower().Contains(@"\orig_")) {

                AssetFileName = PrivateAssetsHelper.Instance.GetPrivateAssetFileName(ctxt);
            }

            if (filename.ToLower().Contains(@"\assets\") && !filename.ToLower().Contains(@"\thumb_") && !filename.ToLower().Contains(@"\orig_") && !filename.ToLower().Contains(@"_indexed\")) {
                string strippedAssetFileName = Path.GetFileNameWithoutExtension(Path.GetFileName(filename));
                var managerObj = Cms.ObjectFactory.Get<Jallavik.Cms.Content.IAssetManager>();
                var criteria = new Jallavik.Cms.Content.AssetCriteria();
                criteria.AddFilter(Jallavik.Cms.Content.AssetProperty.FileName, Jallavik.Cms.Common.CriteriaFilterOperator.Contains, strippedAssetFileName);
                var Data = managerObj.GetList(criteria).FirstOrDefault();
                if (Data != null) {
                    AssetFileName = Data.AssetData.FileName;
                }
            }

            return AssetFileName;
        }

        #region IHttpHandler Members

        private void ReturnCode(int code, string message) {
            HttpContext.Current.Response.StatusCode = code;
            HttpContext.Current.Response.StatusDescription = message;
        }
  
        void IHttpHandler.ProcessRequest(HttpContext ctxt) {

            // if trailing period, return error
            string filename = ctxt.Request.PhysicalPath;
            if (filename[filename.Length - 1] == '.' ) { 
                this.ReturnCode(404, "Resource not found");
                return;
            }

            byte[] fileBytes = null;

            FileInfo fi = null;

            try {
                fi = new FileInfo(filename);
            } catch (System.Security.SecurityException  ) {
                ReturnCode(404, "Access Denied");
                return;
            }
            catch (Exception  ) {
                ReturnCode(404, "Resource not found");
                return;
            }
           
            // saving file information for future reference
            InternalRequestedFileInfo = fi;
            InternalRequestedFileMimeType = _GetMimeMapping(filename);


            // case 1: check if the image exists on this web server, file exists.
            // case 2: image does not exist on webserver, but it exists on shared storage.
            // case 3: image does not exists on webserver, but there are other web servers running and we are in a load balanced environment. 

            // check if using shared storage
            if (fi.Exists) {
                if ((fi.Attributes & FileAttributes.Hidden) != 0 || ((fi.Attributes & FileAttributes.Directory) != 0)) {
                    this.ReturnCode(404, "Resource not found");
                    return;
                }
                // case 1: no additional work need to be done.
            }
            if (!fi.Exists) {
                //case 2, 3:
                fileBytes = getBytes(filename, ctxt);
                
                if (fileBytes == null) {
                    this.ReturnCode(404, "Resource not found");
                    return;
                }
            }

            string assetFileName = "";

            try {
                assetFileName = getAssetFileName(filename, ctxt);
            } catch (UnauthorizedAccessException) {
                this.ReturnCode(401, "Access Denied");
                return;
            }

            ctxt.Response.ContentType = _GetMimeMapping(filename);

            if (AdaptiveImageProcessor.Instance.TryWriteResponse(ctxt, filename, assetFileName)) {
                return;
            }

            #region set response headers
            if (setResponseHeaders(fi, ctxt, filename, assetFileName)) {//early return if 304
                return;
            }
            #endregion


            #region write file to response stream

            if (fi.Exists) {
                ParseRequestHeaderRanges(ctxt);//depends on file info
                if (IsRangeRequest) {
                    ReturnPartialContent(ctxt);
                    return;
                }
                ctxt.Response.AppendHeader(HTTP_HEADER_CONTENT_LENGTH, fi.Length.ToString());
                ctxt.Response.TransmitFile(filename);
                return;
            }
            if (fileBytes != null) {
                ctxt.Response.AppendHeader(HTTP_HEADER_CONTENT_LENGTH, fileBytes.Length.ToString());
                ctxt.Response.BinaryWrite(fileBytes);
                return;
            }


            //if reached here, we have a problem
            this.ReturnCode(404, "Resource not found");
            #endregion

        }
        #endregion

        /// <summary>
        /// Adds the specified http header to the response and in addition
        /// keeps a copy of it in the Headers collection so that
        /// it can be queried later (IIS6 seems to lose the headers)
        /// </summary>
        /// <param name="name"></param>
        /// <param name="value"></param>
        protected void AddHeader(HttpResponse Response, string name, string value) {
            // Add to internal collection
            InternalResponseHeaders.Add(name, value);
            // Add to response
            Response.AddHeader(name, value);
        }

        private void SendBackEntireContentHeader() {
            StartRangeBytes = new long[1] { 0 };//start at the beginnning
            EndRangeBytes = new long[1] { InternalRequestedFileInfo.Length - 1 };//to the end of the file
            IsRangeRequest = false;
            IsMultipartRequest = false;
        }

        protected virtual void ParseRequestHeaderRanges(HttpContext context) {
            // If the file doesn't exists or it wasn't parsed via the switch statement that
            // gives the mime type, then we cannot really serve it
            if (InternalRequestedFileInfo == null || !InternalRequestedFileInfo.Exists) {
                return;
            }

            string requestHeaderValue = RetrieveHeader(context.Request, HTTP_HEADER_RANGE, string.Empty);

            if (string.IsNullOrEmpty(requestHeaderValue)) {//return entire content
                SendBackEntireContentHeader();
                return;
            }

            // Parses string such as: bytes=0-100,200-300
            string[] ranges = requestHeaderValue.Replace("bytes=", string.Empty).Split(",".ToCharArray());
            StartRangeBytes = new long[ranges.Length];
            EndRangeBytes = new long[ranges.Length];
            IsRangeRequest = true;
            IsMultipartRequest = (StartRangeBytes.Length > 1);

            // Loop through all the ranges
            for (int i = 0; i < ranges.Length; i++) {
                // Range will be in the following format: 0-23 OR 3000- OR -500
                string[] minMax = ranges[i].Split("-".ToCharArray());

                // If the last part, minMax[1], is null then return the entire range
                // otherwise return the requested inclusive range
                if (string.IsNullOrEmpty(minMax[1])) {
                    EndRangeBytes[i] = InternalRequestedFileInfo.Length - 1;
                } else {
                    EndRangeBytes[i] = long.Parse(minMax[1]);
                }

                // If minMax[0] is null and minMax[1] is not, return the rightmost bytes
                // requested and adjust the min bytes requested
                if (string.IsNullOrEmpty(minMax[0])) {
                    StartRangeBytes[i] = InternalRequestedFileInfo.Length - EndRangeBytes[i];
                    EndRangeBytes[i] = InternalRequestedFileInfo.Length - 1;
                } else {
                    StartRangeBytes[i] = long.Parse(minMax[0]);
                }

                // Oops, they requested more than there really is, return the entire length
                if (EndRangeBytes[i] > (InternalRequestedFileInfo.Length - 1)) {
                    // chrome seems to want to get the entire file after doing multiple range
                    // requests, so it won't cache it. this tries to work around this problem
                    // FF doesn't behave this way
                    if (StartRangeBytes[i] == 0) {
                        SendBackEntireContentHeader();
                        return;
                    }

                    EndRangeBytes[i] = InternalRequestedFileInfo.Length - 1;
                }
            }
        }

        private static string _GetMimeMapping(string filename) {
            string ret = null;
            int dot = filename.LastIndexOf('.');
            if (dot > 0) {
                if (dot > filename.LastIndexOf('\\')) {//last ocurring '.' is in the file name
                    ret = LoadBalanceRequestFile.getMimeType(filename.Substring(dot + 1));
                }
            }
            if (ret == null) {
                return DEFAULT_CONTENTTYPE;
            }
            return ret;
        }

        private string RetrieveHeader(HttpRequest Request, string headerName, string defaultValue) {
            if (!string.IsNullOrEmpty(Request.Headers[headerName])) {
                return Request.Headers[headerName].Replace("\"", string.Empty);
            }
            return defaultValue;
        }

        /// <summary>
        /// Returns the partial content via streaming or if a multipart 
        /// request, in a multipart MIME format
        /// </summary>
        /// <param name="context"></param>
        private void ReturnPartialContent(HttpContext context) {
            // If this is not a range request or the file doesn't exists or it wasn't parsed via the switch 
            // statement that gives the mime type, then we cannot really serve a byte range
            if (!IsRangeRequest || InternalRequestedFileInfo == null || !InternalRequestedFileInfo.Exists) {
                return;
            }

            HttpRequest Request = context.Request;
            HttpResponse Response = context.Response;

            // We are returning a 206 regardless of the number of ranges
            Response.StatusCode = 206;

            // If a Multipart response, do not set the Content-Range on the header
            if (!IsMultipartRequest) {
                AddHeader(Response, HTTP_HEADER_CONTENT_RANGE, string.Format("bytes {0}-{1}/{2}", StartRangeBytes[0].ToString(), EndRangeBytes[0].ToString(), InternalRequestedFileInfo.Length.ToString()));
            }

            WriteCommonResponseHeaders(Response, ComputeContentLength(), (IsMultipartRequest ? MULTIPART_CONTENTTYPE : InternalRequestedFileMimeType));

            // Since this is a HEAD request, the content will not be returned
            if (!Request.HttpMethod.Equals(HTTP_METHOD_HEAD)) {
                ReturnChunkedResponse(context);
            }
        }

        private void WriteCommonResponseHeaders(HttpResponse Response, long contentLength, string contentType) {
            AddHeader(Response, HTTP_HEADER_CONTENT_LENGTH, contentLength.ToString());
            AddHeader(Response, HTTP_HEADER_CONTENT_TYPE, contentType);
            AddHeader(Response, HTTP_HEADER_LAST_MODIFIED, InternalRequestedFileInfo.LastWriteTimeUtc.ToString("r"));
        }

        private int ComputeContentLength() {
            // If the file doesn't exists or it wasn't parsed via the switch statement that
            // gives the mime type, then we cannot really serve a byte range
            if (!IsRangeRequest || InternalRequestedFileInfo == null || !InternalRequestedFileInfo.Exists) {
                return 0;
            }

            int totalContentLength = 0;
            int count = StartRangeBytes.Length;

            for (int i = 0; i < count; i++) {
                totalContentLength += (Convert.ToInt32(EndRangeBytes[i] - StartRangeBytes[i]) + 1);
                if (IsMultipartRequest) {
                    totalContentLength += MULTIPART_BOUNDARY.Length
                        + 2  // Header boundary line    
                        + 14 // Length of 'Content-Type: '
                        + InternalRequestedFileMimeType.Length
                        + 2 // CLRF
                        + 21 // Length of 'Content-Range: bytes '
                        + StartRangeBytes[i].ToString().Length
                        + 1 // -
                        + EndRangeBytes[i].ToString().Length
                        + 1 // forward slash
                        + InternalRequestedFileInfo.Length.ToString().Length
                        + 2 + 2 + 2 + 2; // CLRF * 4
                }
            }

            if (IsMultipartRequest) {
                // Add the ending MULTIPART_BOUNDARY lenght + 6 = `--Boundary--`
                totalContentLength += MULTIPART_BOUNDARY.Length + 6;
            }

            return totalContentLength;
        }

        private void ReturnChunkedResponse(HttpContext context) {
            // If the file doesn't exists or it wasn't parsed via the switch statement that
            // gives the mime type, then we cannot really serve a byte range
            if (!IsRangeRequest || InternalRequestedFileInfo == null || !InternalRequestedFileInfo.Exists) {
                return;
            }

            HttpResponse Response = context.Response;
            Response.Output.NewLine = "\r\n";// multipart lines end in CRLF, as ComputeContentLength counts them

            byte[] buffer = new byte[BufferSize];
            using (FileStream fs = InternalRequestedFileInfo.OpenRead()) {//can't pass locally defined parameter to a using operation
                // Loop through all the sets of ranges
                int count = StartRangeBytes.Length;
                for (int i = 0; i < count; i++) {
                    fs.Seek(StartRangeBytes[i], SeekOrigin.Begin);
                    int bytesLeftToSend = Convert.ToInt32(EndRangeBytes[i] - StartRangeBytes[i]) + 1;

                    // Print a boundary header for this range:
                    // --<q1w2e3r4t5y6u7i8o9p0>
                    // Content-Type: mime
                    // Content-Range: bytes start-end/total
                    if (IsMultipartRequest) {
                        Response.Output.WriteLine("--" + MULTIPART_BOUNDARY);
                        Response.Output.WriteLine(string.Format("{0}: {1}", HTTP_HEADER_CONTENT_TYPE, InternalRequestedFileMimeType));
                        Response.Output.WriteLine(string.Format("{0}: bytes {1}-{2}/{3}", HTTP_HEADER_CONTENT_RANGE, StartRangeBytes[i], EndRangeBytes[i], InternalRequestedFileInfo.Length));
                        Response.Output.WriteLine();
                    }

                    while (bytesLeftToSend > 0) {
                        if (!Response.IsClientConnected) {
                            // If client is no longer connected, then bail out
                            return;
                        }

                        // Read the bytes into our buffer
                        int bytesRead = fs.Read(buffer, 0,
                            (BufferSize < bytesLeftToSend) ? BufferSize : bytesLeftToSend);

                        // Write the bytes out to the stream
                        Response.OutputStream.Write(buffer, 0, bytesRead);

                        // Reduce our count of the bytes left to send
                        bytesLeftToSend -= bytesRead;

                        // Flush the data in the ASP.NET buffer to the client now
                        Response.Flush();
                    }

                    if (IsMultipartRequest) {
                        Response.Output.WriteLine();
                    }
                }
                if (IsMultipartRequest) {
                    Response.Output.WriteLine("--" + MULTIPART_BOUNDARY + "--");
                }
            }
        }

    }

    internal class FileInfoContainer {
        public int ExceptionType = 0;
        public string ExceptionVal = "";
        public long Length = 0;
        public FileAttributes Attributes = FileAttributes.Normal;
        public DateTime LastWriteTime = DateTime.MaxValue;
    }
}
