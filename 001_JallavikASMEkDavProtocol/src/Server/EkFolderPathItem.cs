using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;
using Jallavik.ASM.EkDavProtocol.Response;

namespace Jallavik.ASM.EkDavProtocol.Server
{
    /// <summary>
    /// Base of the items a DAV server serves (folders, resources, lock-null items). It holds
    /// what names an item for its user, keeps the item's write locks and its own (dead)
    /// properties for the application's lifetime, tells whether the client holds the tokens the
    /// locks ask for, and finds the item's parent folder through the core serving the request.
    /// </summary>
    public abstract class EkFolderPathItem : IEkFolderPathItem, IEkLock
    {
        private class LockEntry
        {
            public EkLockInfo Info;
            public DateTime Expires;
        }

        // Deep locks are looked for this many folders up at most.
        private const int maxAncestors = 64;

        [ThreadStatic]
        private static EkBaseDavCore currentCore;

        private static readonly object sync = new object();
        private static readonly Dictionary<string, List<LockEntry>> locks = new Dictionary<string, List<LockEntry>>();
        private static readonly Dictionary<string, List<Property>> properties = new Dictionary<string, List<Property>>();

        private string id;
        private string name;
        private string path;
        private DateTime created;
        private DateTime modified;
        private long userId;
        private int loginToken;
        private int contentLanguage;
        private long taxonomyId;
        private long contentId;
        private bool isInWorkArea;
        private string contentStatus;
        private bool delWhenReplace = true;

        protected EkFolderPathItem(string id, string name, string path, DateTime created, DateTime modified, long userId, int loginToken,
                int contentLanguage, long taxonomyId, long contentId, bool isInWorkArea, string contentStatus)
        {
            this.id = id;
            this.name = name;
            this.path = path;
            this.created = created;
            this.modified = modified;
            this.userId = userId;
            this.loginToken = loginToken;
            this.contentLanguage = contentLanguage;
            this.taxonomyId = taxonomyId;
            this.contentId = contentId;
            this.isInWorkArea = isInWorkArea;
            this.contentStatus = contentStatus;
        }

        /// <summary>
        /// The core serving the request on this thread; the handlers set it.
        /// </summary>
        internal static EkBaseDavCore CurrentCore
        {
            get { return currentCore; }
            set { currentCore = value; }
        }

        public string ID
        {
            get { return id; }
        }

        public string Name
        {
            get { return name; }
        }

        public string Path
        {
            get { return path; }
        }

        public DateTime Created
        {
            get { return created; }
        }

        public DateTime Modified
        {
            get { return modified; }
        }

        public long UserId
        {
            get { return userId; }
        }

        public int LoginToken
        {
            get { return loginToken; }
        }

        public int ContentLanguage
        {
            get { return contentLanguage; }
        }

        public long TaxonomyId
        {
            get { return taxonomyId; }
        }

        public long ContentId
        {
            get { return contentId; }
        }

        public bool IsInWorkArea
        {
            get { return isInWorkArea; }
        }

        public string ContentStatus
        {
            get { return contentStatus; }
        }

        /// <summary>
        /// Whether a copy or move of this item may replace what stands at its destination; COPY
        /// and MOVE set it from the Overwrite header.
        /// </summary>
        public bool DelWhenReplace
        {
            get { return delWhenReplace; }
            set { delWhenReplace = value; }
        }

        protected string ConnectionString
        {
            get
            {
                ConnectionStringSettings settings = ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"];
                return settings == null ? null : settings.ConnectionString;
            }
        }

        /// <summary>
        /// The folder that holds this item, found by the core from the item's path; null for the
        /// root or outside a request.
        /// </summary>
        public IEkDavFolder Parent
        {
            get
            {
                EkBaseDavCore core = currentCore;
                string parentPath = ParentPath();
                if (core == null || parentPath == null)
                {
                    return null;
                }
                return core.GetFolderPathItem(parentPath, userId, loginToken, contentLanguage, taxonomyId, contentId) as IEkDavFolder;
            }
        }

        /// <summary>
        /// A folder's path ends with its own name ("/Docs/Sub/"). A resource's path ends with its
        /// name ("/Docs/a.txt") or names the folder that holds it ("/Docs").
        /// </summary>
        private string ParentPath()
        {
            string trimmed = (path ?? "").Replace('\\', '/').TrimEnd('/');

            if (!(this is IEkDavFolder) && !trimmed.EndsWith("/" + name, StringComparison.Ordinal) && trimmed != name)
            {
                return trimmed + "/";
            }

            if (trimmed.Length == 0)
            {
                return null;
            }

            int last = trimmed.LastIndexOf('/');
            return last < 0 ? "/" : trimmed.Substring(0, last + 1);
        }

        private string Key
        {
            get { return (this is IEkDavFolder ? "folder:" : "item:") + id; }
        }

        /// <summary>
        /// True when no lock stands on this item, or on a folder above it with depth infinity, or
        /// when the client's If header holds the token of one of them.
        /// </summary>
        public bool ClientHasToken
        {
            get
            {
                List<EkLockInfo> standing = StandingLocks();
                if (standing.Count == 0)
                {
                    return true;
                }

                EkBaseDavCore core = currentCore;
                StringCollection tokens = (core == null || core.Request == null) ? new StringCollection() : core.Request.ClientLockTokens;
                foreach (EkLockInfo lockInfo in standing)
                {
                    if (tokens.Contains(lockInfo.Token))
                    {
                        return true;
                    }
                }
                return false;
            }
        }

        /// <summary>
        /// This item's locks and the deep locks of the folders above it.
        /// </summary>
        private List<EkLockInfo> StandingLocks()
        {
            List<EkLockInfo> standing = new List<EkLockInfo>(ActiveLocks);
            standing.AddRange(InheritedLocks());
            return standing;
        }

        private List<EkLockInfo> InheritedLocks()
        {
            List<EkLockInfo> inherited = new List<EkLockInfo>();

            IEkDavFolder folder = Parent;
            for (int n = 0; folder != null && n < maxAncestors; ++n)
            {
                IEkLock folderLock = folder as IEkLock;
                if (folderLock != null)
                {
                    foreach (EkLockInfo lockInfo in folderLock.ActiveLocks)
                    {
                        if (lockInfo.Deep)
                        {
                            inherited.Add(lockInfo);
                        }
                    }
                }
                folder = folder.Parent;
            }

            return inherited;
        }

        private List<LockEntry> LiveEntries()
        {
            List<LockEntry> entries;
            if (!locks.TryGetValue(Key, out entries))
            {
                return new List<LockEntry>();
            }

            entries.RemoveAll(entry => entry.Expires <= DateTime.UtcNow);
            if (entries.Count == 0)
            {
                locks.Remove(Key);
            }
            return entries;
        }

        private static DateTime ExpiryOf(long timeout)
        {
            return timeout > 0 ? DateTime.UtcNow.AddSeconds(timeout) : DateTime.MaxValue;
        }

        /// <summary>
        /// The locks on this item, each with the seconds it has left (0: no time-out).
        /// </summary>
        public EkLockInfo[] ActiveLocks
        {
            get
            {
                lock (sync)
                {
                    List<EkLockInfo> active = new List<EkLockInfo>();
                    foreach (LockEntry entry in LiveEntries())
                    {
                        EkLockInfo lockInfo = entry.Info;
                        if (entry.Expires != DateTime.MaxValue)
                        {
                            lockInfo.Timeout = Math.Max(1, (long)Math.Ceiling((entry.Expires - DateTime.UtcNow).TotalSeconds));
                        }
                        active.Add(lockInfo);
                    }
                    return active.ToArray();
                }
            }
        }

        /// <summary>
        /// Takes the write lock lockInfo describes. A shared lock may join other shared locks; an
        /// exclusive one needs the item, and the deep-locked folders above it, free.
        /// </summary>
        public virtual EkDAVResponse Lock(ref EkLockInfo lockInfo)
        {
            List<EkLockInfo> inherited = InheritedLocks();

            lock (sync)
            {
                List<LockEntry> entries = LiveEntries();
                foreach (LockEntry entry in entries)
                {
                    inherited.Add(entry.Info);
                }

                foreach (EkLockInfo other in inherited)
                {
                    if (!other.Shared || !lockInfo.Shared)
                    {
                        return new LockedResponse();
                    }
                }

                locks[Key] = entries;
                entries.Add(new LockEntry { Info = lockInfo, Expires = ExpiryOf(lockInfo.Timeout) });
            }

            return new OkResponse(-1);
        }

        /// <summary>
        /// Restarts the time-out of the lock whose token lockInfo holds, and gives back that lock.
        /// </summary>
        public virtual EkDAVResponse RefreshLock(ref EkLockInfo lockInfo)
        {
            lock (sync)
            {
                foreach (LockEntry entry in LiveEntries())
                {
                    if (entry.Info.Token == lockInfo.Token)
                    {
                        entry.Info.Timeout = lockInfo.Timeout;
                        entry.Expires = ExpiryOf(lockInfo.Timeout);
                        lockInfo = entry.Info;
                        return new OkResponse(-1);
                    }
                }
            }

            return new PreconditionFailedResponse();
        }

        public virtual EkDAVResponse Unlock(string lockToken)
        {
            lock (sync)
            {
                List<LockEntry> entries = LiveEntries();
                if (entries.RemoveAll(entry => entry.Info.Token == lockToken) > 0)
                {
                    if (entries.Count == 0)
                    {
                        locks.Remove(Key);
                    }
                    return new NoContentResponse();
                }
            }

            return new ConflictResponse();
        }

        /// <summary>
        /// Drops the item's locks, and its properties too when it is gone for good.
        /// </summary>
        internal void Forget(bool withProperties)
        {
            lock (sync)
            {
                locks.Remove(Key);
                if (withProperties)
                {
                    properties.Remove(Key);
                }
            }
        }

        /// <summary>
        /// Fills in the values of the properties asked for that were set on the item; with none
        /// asked for (null), gives all of them.
        /// </summary>
        public virtual EkDAVResponse GetProperties(ref Property[] props)
        {
            lock (sync)
            {
                List<Property> stored;
                if (!properties.TryGetValue(Key, out stored))
                {
                    stored = new List<Property>();
                }

                if (props == null)
                {
                    props = stored.ToArray();
                }
                else
                {
                    for (int i = 0; i < props.Length; ++i)
                    {
                        int index = IndexOf(stored, props[i]);
                        if (index >= 0)
                        {
                            props[i].Value = stored[index].Value;
                        }
                    }
                }
            }

            return new OkResponse(-1);
        }

        /// <summary>
        /// Sets and removes properties of the item; a lock the client holds no token for refuses
        /// all of them.
        /// </summary>
        public virtual EkDAVResponse UpdateProperties(Property[] setProps, Property[] delProps)
        {
            if (!ClientHasToken)
            {
                return new LockedResponse();
            }

            lock (sync)
            {
                List<Property> stored;
                if (!properties.TryGetValue(Key, out stored))
                {
                    stored = new List<Property>();
                    properties.Add(Key, stored);
                }

                foreach (Property property in setProps ?? new Property[0])
                {
                    int index = IndexOf(stored, property);
                    if (index >= 0)
                    {
                        stored[index] = property;
                    }
                    else
                    {
                        stored.Add(property);
                    }
                }

                foreach (Property property in delProps ?? new Property[0])
                {
                    int index = IndexOf(stored, property);
                    if (index >= 0)
                    {
                        stored.RemoveAt(index);
                    }
                }
            }

            return new OkResponse(-1);
        }

        private static int IndexOf(List<Property> stored, Property property)
        {
            return stored.FindIndex(p => p.Name == property.Name && p.Namespace == property.Namespace);
        }

        public abstract EkDAVResponse CopyTo(IEkDavFolder folder, IEkFolderPathItem item, string destName, bool deep);

        public abstract EkDAVResponse Delete();

        public abstract EkDAVResponse MoveTo(IEkDavFolder folder, IEkFolderPathItem item, string destName);
    }
}
