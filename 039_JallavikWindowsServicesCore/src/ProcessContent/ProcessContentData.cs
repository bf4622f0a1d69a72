/*
 * One content item read from the database. It holds the item's id and language, the site path it
 * belongs to, and an action time inherited from ExecTime, which ProcessContentDataList uses as its
 * grouping key.
 */
using System;
using Jallavik.FileSync.Common;

namespace Jallavik.WindowsServices.Core.ProcessContent
{
    [Serializable]
    public class ProcessContentData: ExecTime
    {
        private string _sitePath;
        private ContentKey _contentKey;

        public ProcessContentData()
        {
            _contentKey = new ContentKey();
            _sitePath = "";
        }

        public string SitePath
        {
            get { return _sitePath; }
            set { _sitePath = value; }
        }

        public ContentKey ContentData
        {
            get { return _contentKey; }
            set { _contentKey = value; }
        }
    }
}
