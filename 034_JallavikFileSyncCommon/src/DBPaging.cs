using System;

namespace Jallavik.FileSync.Common
{
    public class DBPageSettings
    {
        public static int MaxSingleTransferCount { get { return 800; } } //To be used by all DB Comm Objects.
    }

    public class DBPagingHelper
    {
        private int _recordCount = 0; //For Page-level Paging implementation

        public void IncrementRecordCount() { _recordCount++; }

        public void Reset() { _recordCount = 0; }

        public void Reset(IPagedResult result)
        {
            this.Reset();
            if (result != null)
            {
                result.Version = 0;
                result.MoreItemsAvailable = false;
            }
        }

        public bool RecordsExceeded(QueryParameter parameter)
        {
            if (parameter != null)
            {
                if (_recordCount >= parameter.MaxRows &&
                    parameter.MaxRows != null)
                {
                    return true;
                }
                return false;
            }
            else
            {
                if (_recordCount >= DBPageSettings.MaxSingleTransferCount)
                {
                    return true;
                }
                return false;
            }
        }

        public bool RecordsExceeded(IPagedResult result, QueryParameter parameter)
        {
            //This method serves the needs of the new objects and methods
            //with paging functionality embedded. This only affects the
            //workflow going forward, but we need to stick ot the old workflow
            //to support the current databases while not forcing them to update. 
            if (result == null)
            {
                return this.RecordsExceeded(parameter);
            }
            else
            {
                if (this.RecordsExceeded(parameter))
                {
                    result.MoreItemsAvailable = true;
                    return true;
                }
                else
                {
                    return false;
                }
            }

        }

        public void UpdateVersion(IPagedResult result, DBValueParser parser)
        {
            var parsedVersion = parser.ParseLongValue("Version");

            if (parsedVersion != null &&
                result != null)
            {
                result.Version = Math.Max(result.Version, parsedVersion.Value);
            }
        }
    }
}
