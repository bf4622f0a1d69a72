using System;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// Common Sql constants
    /// </summary>
    public static class Sql
    {

        /// <summary>
        /// Each fragment carries its own leading and trailing space, so fragments can be
        /// concatenated directly without adding separators.
        /// </summary>
        public const string WhereExists = " where exists ";
        public const string And = " and ";
        public const string OpenBrace = " ( ";
        public const string EndBrace = " ) ";

        /// <summary>
        /// Table aliases used across sql queries
        /// </summary>
        [Serializable]
        public class TableAlias
        {
            /// <summary>
            /// Short aliases used when joining tables in generated queries. They must be unique
            /// within one query, or the SQL becomes ambiguous.
            /// </summary>
            public const string app = "app";
            public const string t = "t";
            public const string tgo = "tgo";
            public const string tag = "tag";
            public const string c = "c";
            public const string ti = "ti";
            public const string c2 = "c2";
            public const string con = "con";
            public const string lib = "lib";
            public const string cmt = "cmt";
            public const string tsk = "tsk";
            public const string mi = "mi";
            public const string map = "map";
            public const string tct = "tct";
        }

        /// <summary>
        /// Columns used across Sql queries
        /// </summary>
        [Serializable]
        public class Columns
        {
            /// <summary>
            /// Quoted x column
            /// </summary>
            public const string QuotedX = "'x'";
        }

        /// <summary>
        /// Constants for Content synchronization
        /// </summary>
        public static class ContentSync
        {
            /// <summary>
            /// Content id column name
            /// </summary>
            public const string content_id = "content_id";
            /// <summary>
            /// Content language column name
            /// </summary>
            public const string content_language = "content_language";

            /// <summary>
            /// ID alternatives for various tables
            /// </summary>
            public static class IdAlt
            {
                /// <summary>
                /// Some tables name the content id column differently from content_id. These are
                /// the column names used for those tables.
                /// </summary>
                public const string form_id = "form_id";
                public const string objectid = "objectid";
                public const string object_id = "object_id";
                public const string taxonomy_item_id = "taxonomy_item_id";
                public const string ContentId = "ContentId";
                public const string page_id = "page_id";
                public const string id = "id";
                public const string targetid = "targetid";
            }

            /// <summary>
            /// Contains lang id alternatives for various tables
            /// </summary>
            public static class LangAlt
            {
                /// <summary>
                /// Some tables name the language column differently from content_language. These
                /// are the column names used for those tables.
                /// </summary>
                public const string ContentLanguage = "ContentLanguage";
                public const string taxonomy_item_language = "taxonomy_item_language";
                public const string page_language = "page_language";
                public const string languageid = "languageid";
                public const string content_lang = "content_lang";
            }
        }
    }
}
