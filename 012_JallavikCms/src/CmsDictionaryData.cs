namespace Jallavik.Cms
{
    using System;
    using System.Collections.Specialized;

    using Jallavik.Cms.Workarea.Framework.Attributes;

    /// <summary>
    /// The CmsDictionaryData Class
    /// </summary>
    [Serializable]
    [WorkareaLocalization("CmsDictionary")]
    [WorkareaQuery(typeof(CmsDictionaryProperty))]
    public class CmsDictionaryData : ICmsDataObject
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="CmsDictionaryData" /> class.
        /// </summary>
        /// <param name="name">Name is always case insensitive</param>
        public CmsDictionaryData(string name)
        {
            // Only the name is set here; Values stays null until a caller assigns a collection, so
            // readers must check for null.
            this.Name = name;
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Gets or sets Id
        /// </summary>
        [Workarea("generic id", true, false, false, true)]
        public long Id { get; set; }

        /// <summary>
        /// Gets or sets CmsDictionary name.
        /// </summary>
        [Workarea("lbl name")]
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets Collection of name value pairs.
        /// </summary>
        [Workarea("lbl CmsDictionary variables")]
        public NameValueCollection Values { get; set; }

        #endregion Properties
    }
}
