#region using
using System;
using System.Web.UI;
#endregion

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// One entry in the breadcrumb trail. BreadCrumb keeps these in session state, and equality
    /// compares all five fields joined together.
    /// </summary>
    public class BreadCrumbItem
    {
        /// <summary>
        /// This flag is static, so it is shared process-wide. BreadCrumb sets it from its own field
        /// every time a trail is built.
        /// </summary>
        private static bool _caseSensitiveUrlComparison;

        private string _rawUrl = string.Empty;
        private string _displayTitle = string.Empty;
        private string _iconAlt = string.Empty;
        private string _iconPath = string.Empty;
        private string _target = string.Empty;

        public BreadCrumbItem()
        {
        }

        public BreadCrumbItem(string rawUrl, string displayTitle, string iconPath, string iconAlt, string target)
        {
            this._rawUrl = rawUrl;
            this._displayTitle = displayTitle;
            this._iconPath = iconPath;
            this._iconAlt = iconAlt;
            this._target = target;
        }

        /// <summary>
        /// Gets or Sets the RawUrl
        /// </summary>
        public string RawUrl
        {
            get
            {
                return this._rawUrl;
            }
            set
            {
                this._rawUrl = value;
            }
        }

        /// <summary>
        /// Gets or Sets the Display Title
        /// </summary>
        public string DisplayTitle
        {
            get
            {
                return this._displayTitle;
            }
            set
            {
                this._displayTitle = value;
            }
        }

        /// <summary>
        /// Gets or Sets the icon image path
        /// </summary>
        public string IconPath
        {
            get
            {
                return this._iconPath;
            }
            set
            {
                this._iconPath = value;
            }
        }

        /// <summary>
        /// Gets or Sets the icon alt value for the icon
        /// </summary>
        public string IconAlt
        {
            get
            {
                return this._iconAlt;
            }
            set
            {
                this._iconAlt = value;
            }
        }

        /// <summary>
        /// Gets or Sets the target attribute
        /// </summary>
        public string Target
        {
            get
            {
                return this._target;
            }
            set
            {
                this._target = value;
            }
        }

        /// <summary>
        /// Gets or sets if the url comparison should be case sensitive while determining
        /// the contents of the trail.
        /// </summary>
        public static bool CaseSensitiveUrlComparison
        {
            get
            {
                return _caseSensitiveUrlComparison;
            }
            set
            {
                _caseSensitiveUrlComparison = value;
            }
        }

        /// <summary>
        /// Overlaods the Equal() operator to handle an instance of a BreadCrumbItem
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            BreadCrumbItem item2 = obj as BreadCrumbItem;
            if (item2 == null)
            {
                return false;
            }
            // The comparison uses the joined text, so different field splits can collide. For
            // example, title "ab" with URL "c" matches title "a" with URL "bc". ToLower uses the
            // current culture.
            if (_caseSensitiveUrlComparison)
            {
                return this.ToString() == item2.ToString();
            }
            else
            {
                return this.ToString().ToLower() == item2.ToString().ToLower();
            }
        }


        /// <summary>
        /// Required because Equals() is overloaded
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            // The hash is reference-based, so equal items can produce different hashes. These
            // items should not be used as keys in a hash-based collection.
            return base.GetHashCode();
        }


        /// <summary>
        /// Returns an easy to read string about the BreadCrumbItem.
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Equals depends on this concatenation, so changing the format or the field order
            // changes which items count as equal.
            return this.DisplayTitle + this.RawUrl + this.IconPath + this.IconAlt + this.Target;
        }
    }
}
