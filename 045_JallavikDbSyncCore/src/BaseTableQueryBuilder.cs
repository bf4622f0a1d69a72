/*
 * Base for query builders that stores the VersionDetail given at construction and exposes it
 * read-only through Version.
 */
using System;
using Jallavik.FileSync.Common;
using System.Runtime.Serialization;

namespace Jallavik.DbSync.Core
{
    [
    Serializable(),
    DataContract
    ]
    public abstract class BaseTableQueryBuilder
    {
        private VersionDetail _versionDetail;

        protected BaseTableQueryBuilder(VersionDetail version)
        {
            _versionDetail = version;
        }

        public VersionDetail Version
        {
            get
            {
                return this._versionDetail;
            }
        }
    }
}
