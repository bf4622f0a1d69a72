/*
 * Holds one category node for a map: its id, title, path, parent id, a has-children flag and an
 * array of child nodes of the same type. Nested instances form a tree, and every member is a plain
 * stored value with no checks.
 */
namespace Jallavik.Cms
{
    using System;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    [Serializable()]
    public class MapCategoryData
    {
        private long mcategoryId;
        private string mcategoryTitle;
        private string mcatpath;
        private long mparentId;
        private bool mchild;
        /// <summary>
        /// Holds the child nodes and stays null until set.
        /// </summary>
        private MapCategoryData[] mmapcatdata;


        public long CategoryId
        {
            get
            {
                return mcategoryId;
            }
            set
            {
                mcategoryId = value;
            }
        }
        public string CategoryTitle
        {
            get
            {
                return mcategoryTitle;
            }
            set
            {
                mcategoryTitle = value;
            }
        }

        public string CategoryPath
        {
            get
            {
                return mcatpath;
            }
            set
            {
                mcatpath = value;
            }
        }
        public long ParentId
        {
            get
            {
                return mparentId;
            }
            set
            {
                mparentId = value;
            }
        }
        /// <summary>
        /// Set on its own; nothing here keeps it in step with whether Category holds any nodes.
        /// </summary>
        public bool HasChildren
        {
            get
            {
                return mchild;
            }
            set
            {
                mchild = value;
            }
        }
        public MapCategoryData[] Category
        {
            get
            {
                return mmapcatdata;
            }
            set
            {
                mmapcatdata = value;
            }
        }

        /// <summary>
        /// Ids start at 0, strings empty and Category null, so code walking the tree must check
        /// Category for null.
        /// </summary>
        public MapCategoryData()
            : base()
        {
            mcategoryId = 0;
            mcategoryTitle = "";
            mparentId = 0;
            mchild = false;
            mmapcatdata = null;
            mcatpath = "";
        }
    }
}
