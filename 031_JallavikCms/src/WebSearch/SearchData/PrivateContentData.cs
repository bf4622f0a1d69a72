/*
 * Identifies one private content item by ID, language and folder, all zero until set. It renders
 * the item as a compact "id:language:folder;" token.
 */
using System;
using System.Runtime.CompilerServices;
using System.Security.Principal;
using System.Web.Caching;

using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.WebSearch.SearchData
{
    /// <summary>
    /// Encapsulates any public security data
    /// </summary>
    internal class PrivateContentData
    {
        private Int64 _contentID;
        private Int32 _contentLanguage;
        private Int64 _folderID;

        public PrivateContentData()
        {
            _contentID = 0;
            _contentLanguage = 0;
            _folderID = 0;
        }

        public Int64 ContentID
        {
            get { return _contentID; }
            set { _contentID = value; }
        }

        public Int32 ContentLanguage
        {
            get { return _contentLanguage; }
            set { _contentLanguage = value; }
        }

        public Int64 FolderID
        {
            get { return _folderID; }
            set { _folderID = value; }
        }

        /// <summary>
        /// For example, ID 42, language 1033 and folder 7 give "42:1033:7;". The trailing semicolon
        /// keeps tokens separable when several are joined end to end.
        /// </summary>
        public override string ToString()
        {
            return _contentID.ToString() + ":" + _contentLanguage.ToString() + ":" + _folderID.ToString() + ";";
        }

    }
    
}
