/*
 * Runs the DAV core in memory for the tests. MemoryDav holds every item in one dictionary keyed by
 * normalized path, and its GetFolderPathItem serves lookups from that dictionary. Send builds a
 * DavRequest, hands it to the base Run and captures the result in a DavAnswer. MemFolder,
 * MemResource and MemLockNull each keep a reference back to MemoryDav and carry out creation,
 * copy, move and delete by adding or removing dictionary entries, so the dictionary is the only
 * state they share. Fixtures build the tree with Folder and File before sending requests, and then
 * read it back through the indexer and Text.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using Jallavik.ASM.EkDavProtocol.Response;
using Jallavik.ASM.EkDavProtocol.Server;

// Locks and dead properties live in one process-wide store keyed by path, and the fixtures use the
// same paths: they run one after another.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace Jallavik.ASM.EkDavProtocol.Tests
{
    /// <summary>
    /// The library's caller for the tests: a DAV core whose GetFolderPathItem serves a tree of
    /// folders and resources held in memory, keyed by path ("/", "/docs/", "/docs/a.txt").
    /// </summary>
    internal class MemoryDav : EkBaseDavCore
    {
        /// <summary>
        /// Keys come from Key, so a folder's key has no trailing slash ("/docs") even though its
        /// Path does ("/docs/"), and a later Add with the same key replaces the earlier item.
        /// </summary>
        internal readonly Dictionary<string, EkFolderPathItem> Items = new Dictionary<string, EkFolderPathItem>();

        public MemoryDav()
        {
            // The root is always registered, so paths directly under "/" have a parent folder.
            Add(new MemFolder(this, "/"));
        }

        /// <summary>
        /// Dropping trailing slashes makes "/docs/" and "/docs" share one key. "/" trims to an
        /// empty string and maps back to "/"; a file path such as "/docs/a.txt" is unchanged.
        /// </summary>
        internal static string Key(string path)
        {
            string trimmed = path.TrimEnd('/');
            return trimmed.Length == 0 ? "/" : trimmed;
        }

        internal T Add<T>(T item) where T : EkFolderPathItem
        {
            // The indexer overwrites any existing entry. CopyTo relies on this after removing a
            // destination, and MemLockNull relies on it to replace itself with a real item at the
            // same key.
            Items[Key(item.Path)] = item;
            return item;
        }

        internal MemFolder Folder(string path)
        {
            return Add(new MemFolder(this, path));
        }

        internal MemResource File(string path, string text)
        {
            // Text is stored as UTF-8 bytes typed text/plain, so "hello" gives a length of 5.
            return Add(new MemResource(this, path, Encoding.UTF8.GetBytes(text), "text/plain"));
        }

        internal EkFolderPathItem this[string path]
        {
            get
            {
                EkFolderPathItem item;
                // A missing path gives null, which GetFolderPathItem passes to the core as "not
                // found".
                return Items.TryGetValue(Key(path), out item) ? item : null;
            }
        }

        internal string Text(string path)
        {
            // The cast requires a resource: a folder path fails the cast, and a missing path fails
            // when Content is read.
            return Encoding.UTF8.GetString(((MemResource)this[path]).Content);
        }

        internal IEnumerable<EkFolderPathItem> Below(string folderPath)
        {
            // The prefix is the key plus "/": "/docs/" gives "/docs/", which matches "/docs/a.txt"
            // and "/docs/sub/x" at any depth but not "/docsX"; the root gives "/", which matches
            // every key except "/" itself. ToList takes a snapshot so Remove can delete entries
            // while walking the result.
            string prefix = Key(folderPath).TrimEnd('/') + "/";
            return Items.Where(pair => pair.Key != "/" && pair.Key.StartsWith(prefix, StringComparison.Ordinal))
                        .Select(pair => pair.Value).ToList();
        }

        internal void Remove(string path)
        {
            // Descendants go first and then the item itself. For a file the prefix "/docs/a.txt/"
            // matches nothing, so only the file is removed.
            foreach (EkFolderPathItem item in Below(path))
            {
                Items.Remove(Key(item.Path));
            }
            Items.Remove(Key(path));
        }

        public override IEkFolderPathItem GetFolderPathItem(string path, long userId, int loginToken, int languageId, long taxonomyId, long contentId)
        {
            // Only the path is used; the user, login, language, taxonomy and content ids are
            // ignored.
            return this[path];
        }

        internal DavAnswer Send(string method, string path, string body = null, params string[] headers)
        {
            DavRequest request = new DavRequest(method, path, body);
            // Headers arrive as name/value pairs, so Send("COPY", p, null, "Destination", d,
            // "Overwrite", "F") sets two headers; a trailing name without a value is skipped by
            // the i + 1 bound.
            for (int i = 0; i + 1 < headers.Length; i += 2)
            {
                request.Headers[headers[i]] = headers[i + 1];
            }
            // Content-Length is always taken from the body and overrides any value passed in; a
            // null body gives "0".
            request.Headers["Content-Length"] = request.ContentLength.ToString();

            DavAnswer answer = new DavAnswer();
            // The base core reads the request and writes status, headers and body into the answer.
            Run(request, answer);
            return answer;
        }
    }

    internal class MemFolder : EkFolderPathItem, IEkDavFolder, IEkFolderLock
    {
        private readonly MemoryDav dav;

        /// <summary>
        /// The name is the last segment of the key and the Path is the key plus "/": "/docs/sub" or
        /// "/docs/sub/" both give name "sub" and Path "/docs/sub/", while the root gives name ""
        /// and Path "/". The fixed timestamps keep the tests' Last-Modified checks stable.
        /// </summary>
        public MemFolder(MemoryDav dav, string path)
            : base(Guid.NewGuid().ToString(), path == "/" ? "" : MemoryDav.Key(path).Substring(MemoryDav.Key(path).LastIndexOf('/') + 1),
                   MemoryDav.Key(path) == "/" ? "/" : MemoryDav.Key(path) + "/", new DateTime(2020, 3, 5, 14, 7, 9), new DateTime(2020, 3, 5, 14, 7, 9), -1, -1, 1033, -1, -1, false, "")
        {
            this.dav = dav;
        }

        public IEkFolderPathItem[] Children
        {
            get
            {
                // Only direct children are kept: the last '/' of a child's key must sit at the
                // length of this folder's trimmed key. For /docs/ that length is 5; "/docs/a.txt"
                // and "/docs/sub" have their last '/' at index 5, while "/docs/sub/x.txt" has it
                // at 9 and is left out.
                return dav.Below(Path).Where(item => MemoryDav.Key(item.Path).LastIndexOf('/') == MemoryDav.Key(Path).TrimEnd('/').Length)
                          .Cast<IEkFolderPathItem>().ToArray();
            }
        }

        public EkDAVResponse CreateFolder(string name)
        {
            // When ClientHasToken is false the folder is left unchanged and LockedResponse is
            // returned, which the lock tests see as 423.
            if (!ClientHasToken) { return new LockedResponse(); }
            dav.Folder(Path + name);
            return new CreatedResponse(-1);
        }

        public EkDAVResponse CreateResource(string name, Stream content, string contentType)
        {
            if (!ClientHasToken) { return new LockedResponse(); }
            // The body stream is copied into a byte array that the new resource keeps.
            MemoryStream copy = new MemoryStream();
            content.CopyTo(copy);
            dav.Add(new MemResource(dav, Path + name, copy.ToArray(), contentType));
            return new CreatedResponse(-1);
        }

        public EkDAVResponse CreateLockNull(string newItemName, ref EkLockInfo lockInfo)
        {
            if (!ClientHasToken) { return new LockedResponse(); }
            // Add returns the placeholder it stored, so the request's lock info can be applied to
            // that same item.
            MemLockNull lockNull = dav.Add(new MemLockNull(dav, Path + newItemName));
            lockNull.Lock(ref lockInfo);
            return new CreatedResponse(-1);
        }

        public override EkDAVResponse CopyTo(IEkDavFolder folder, IEkFolderPathItem item, string destName, bool deep)
        {
            // The folder's Path ends in "/", so appending destName gives the full destination
            // path.
            string destPath = ((EkFolderPathItem)folder).Path + destName;
            bool replaced = dav[destPath] != null;
            if (replaced)
            {
                // When the destination exists and DelWhenReplace is false, nothing changes and 412
                // is returned, as the Overwrite F tests expect.
                if (!DelWhenReplace) { return new PreconditionFailedResponse(); }
                // The whole old destination subtree is removed first, so no members of a replaced
                // folder remain under the new copy.
                dav.Remove(destPath);
            }

            // The destination folder is created before the children so that each child can be
            // copied into it. With deep false only this empty folder is made, as Depth 0 expects.
            MemFolder copy = dav.Folder(destPath);
            if (deep)
            {
                foreach (EkFolderPathItem child in Children)
                {
                    // Each child copies itself under the new folder with its own name, and child
                    // folders recurse with deep true.
                    child.CopyTo(copy, item, child.Name, true);
                }
            }
            // Replacing an item answers 204 and creating one answers 201.
            return replaced ? (EkDAVResponse)new NoContentResponse() : new CreatedResponse(-1);
        }

        public override EkDAVResponse MoveTo(IEkDavFolder folder, IEkFolderPathItem item, string destName)
        {
            if (!ClientHasToken) { return new LockedResponse(); }
            // A move is a deep copy followed by removal of the source subtree; the copy's status
            // is what gets returned.
            EkDAVResponse copied = CopyTo(folder, item, destName, true);
            dav.Remove(Path);
            return copied;
        }

        public override EkDAVResponse Delete()
        {
            if (!ClientHasToken) { return new LockedResponse(); }
            dav.Remove(Path);
            return new NoContentResponse();
        }
    }

    internal class MemResource : EkFolderPathItem, IEkResource
    {
        private readonly MemoryDav dav;
        private string contentType;

        /// <summary>
        /// The name is the text after the last '/', and the path is kept exactly as given, without
        /// a trailing slash.
        /// </summary>
        public MemResource(MemoryDav dav, string path, byte[] content, string contentType)
            : base(Guid.NewGuid().ToString(), path.Substring(path.LastIndexOf('/') + 1), path,
                   new DateTime(2020, 3, 5, 14, 7, 9), new DateTime(2020, 3, 5, 14, 7, 9), -1, -1, 1033, -1, -1, false, "A")
        {
            this.dav = dav;
            this.Content = content;
            this.contentType = contentType;
        }

        /// <summary>
        /// CopyTo hands this same array to the copy. SaveFromStream swaps in a new array instead of
        /// writing into the old one, so a later PUT changes only one of the two items.
        /// </summary>
        public byte[] Content { get; private set; }

        public long ContentLength
        {
            get { return Content.Length; }
        }

        public string ContentType
        {
            get { return contentType; }
        }

        public EkDAVResponse SaveFromStream(Stream content, string contentType)
        {
            if (!ClientHasToken) { return new LockedResponse(); }
            MemoryStream copy = new MemoryStream();
            content.CopyTo(copy);
            Content = copy.ToArray();
            this.contentType = contentType;
            return new NoContentResponse();
        }

        public EkDAVResponse WriteToStream(Stream output, long startIndex, long count)
        {
            // Writes count bytes starting at startIndex from the stored array; both are narrowed
            // to int.
            output.Write(Content, (int)startIndex, (int)count);
            return new OkResponse(-1);
        }

        public override EkDAVResponse CopyTo(IEkDavFolder folder, IEkFolderPathItem item, string destName, bool deep)
        {
            string destPath = ((EkFolderPathItem)folder).Path + destName;
            bool replaced = dav[destPath] != null;
            if (replaced)
            {
                if (!DelWhenReplace) { return new PreconditionFailedResponse(); }
                dav.Remove(destPath);
            }
            // The copy keeps this resource's content type.
            dav.Add(new MemResource(dav, destPath, Content, contentType));
            return replaced ? (EkDAVResponse)new NoContentResponse() : new CreatedResponse(-1);
        }

        public override EkDAVResponse MoveTo(IEkDavFolder folder, IEkFolderPathItem item, string destName)
        {
            if (!ClientHasToken) { return new LockedResponse(); }
            // A resource has no members, so the copy is not deep.
            EkDAVResponse copied = CopyTo(folder, item, destName, false);
            dav.Remove(Path);
            return copied;
        }

        public override EkDAVResponse Delete()
        {
            if (!ClientHasToken) { return new LockedResponse(); }
            dav.Remove(Path);
            return new NoContentResponse();
        }
    }

    internal class MemLockNull : EkFolderPathItem, ILockNull
    {
        private readonly MemoryDav dav;

        /// <summary>
        /// Unlike folders and resources, a placeholder takes the current time as its timestamps.
        /// </summary>
        public MemLockNull(MemoryDav dav, string path)
            : base(Guid.NewGuid().ToString(), path.Substring(path.LastIndexOf('/') + 1), path,
                   DateTime.UtcNow, DateTime.UtcNow, -1, -1, 1033, -1, -1, false, "")
        {
            this.dav = dav;
        }

        public EkDAVResponse ConvertToResource(Stream content, string contentType)
        {
            if (!ClientHasToken) { return new LockedResponse(); }
            MemoryStream copy = new MemoryStream();
            content.CopyTo(copy);
            // Adding at the same path replaces the placeholder in the dictionary with a real
            // resource, which the lock tests see as 201 and can then read.
            dav.Add(new MemResource(dav, Path, copy.ToArray(), contentType));
            return new CreatedResponse(-1);
        }

        public EkDAVResponse ConvertToFolder()
        {
            if (!ClientHasToken) { return new LockedResponse(); }
            // Creating a folder at the same path likewise replaces the placeholder.
            dav.Folder(Path);
            return new CreatedResponse(-1);
        }

        public override EkDAVResponse CopyTo(IEkDavFolder folder, IEkFolderPathItem item, string destName, bool deep)
        {
            // A placeholder cannot be copied, moved or deleted; each of these answers
            // NotAllowedResponse.
            return new NotAllowedResponse();
        }

        public override EkDAVResponse MoveTo(IEkDavFolder folder, IEkFolderPathItem item, string destName)
        {
            return new NotAllowedResponse();
        }

        public override EkDAVResponse Delete()
        {
            return new NotAllowedResponse();
        }
    }

    /// <summary>
    /// Builds a request from a method, a path and an optional text body. Header values are filled
    /// in afterward by MemoryDav.Send.
    /// </summary>
    internal class DavRequest : EkBaseDavRequest
    {
        private readonly string method;
        private readonly Uri url;
        private readonly MemoryStream body;
        private readonly NameValueCollection headers = new NameValueCollection();

        public DavRequest(string method, string path, string body)
        {
            this.method = method;
            // Every path sits under the "/site" application path on the test host, which is why
            // hrefs and Destination values in the tests include "/site".
            this.url = new Uri("http://dav.test/site" + path);
            // A null body becomes an empty stream, so ContentLength is 0.
            this.body = body == null ? new MemoryStream() : new MemoryStream(Encoding.UTF8.GetBytes(body));
        }

        public override string ApplicationPath { get { return "/site"; } }
        public override Encoding ContentEncoding { get { return Encoding.UTF8; } }
        public override long ContentLength { get { return body.Length; } }
        /// <summary>
        /// Without a Content-Type header the type is text/plain, so a PUT without one stores
        /// text/plain.
        /// </summary>
        public override string ContentType { get { return headers["Content-Type"] ?? "text/plain"; } }
        public override NameValueCollection Headers { get { return headers; } }
        public override string HttpMethod { get { return method; } }
        public override Stream InputStream { get { return body; } }
        public override Uri Url { get { return url; } }
    }

    /// <summary>
    /// What the server answered: status, headers and body.
    /// </summary>
    internal class DavAnswer : IEkDavResponse
    {
        private readonly MemoryStream body = new MemoryStream();

        public readonly NameValueCollection Headers = new NameValueCollection();
        /// <summary>
        /// The status starts at 200 and ContentLength at -1 until the core sets them.
        /// </summary>
        public int StatusCode { get; set; } = 200;
        public string StatusDescription { get; set; }
        public string ContentType { get; set; }
        public Encoding ContentEncoding { get; set; }
        public long ContentLength { get; set; } = -1;

        /// <summary>
        /// Add appends, so a header added twice is read back through the indexer as comma-joined
        /// values.
        /// </summary>
        public void AddHeader(string name, string value) { Headers.Add(name, value); }
        /// <summary>
        /// Clear empties only the body; headers and status stay.
        /// </summary>
        public void Clear() { body.SetLength(0); }
        public Stream OutputStream { get { return body; } }

        /// <summary>
        /// The body is decoded as UTF-8 on each read.
        /// </summary>
        public string Body { get { return Encoding.UTF8.GetString(body.ToArray()); } }

        public XmlDocument Xml
        {
            get
            {
                XmlDocument document = new XmlDocument();
                // LoadXml throws when the body is not well-formed XML, for example on an empty
                // body.
                document.LoadXml(Body);
                return document;
            }
        }

        /// <summary>
        /// XPath matches by namespace URI, so the tests' "d" and "z" prefixes work whatever
        /// prefixes the server writes.
        /// </summary>
        public XmlNamespaceManager Ns(XmlDocument document)
        {
            XmlNamespaceManager ns = new XmlNamespaceManager(document.NameTable);
            ns.AddNamespace("d", "DAV:");
            ns.AddNamespace("z", "urn:test");
            return ns;
        }
    }
}
