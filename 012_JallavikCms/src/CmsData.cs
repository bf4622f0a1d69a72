namespace Jallavik.Cms
{
    using System;
    using System.Runtime.Serialization;
    using Jallavik.Cms.Common;

    /// <summary>The base of the data classes of stored CMS objects, which have an id.</summary>
    [Serializable]
    [DataContract]
    public abstract class CmsData<T> : BaseData<T>, ICmsDataObject
        where T : class
    {
        private long id;

        [DataMember]
        public virtual long Id
        {
            get { return this.id; }
            set { this.id = value; }
        }

        /// <summary>The user-interface text under <paramref name="key"/>, in the current language.</summary>
        protected string GetMessage(string key)
        {
            return new EkMessageHelper(new EkRequestInformation()).GetMessage(key);
        }
    }

    /// <summary>The base of the data classes of CMS objects stored once per language.</summary>
    [Serializable]
    [DataContract]
    public abstract class CmsLocalizedData<T> : CmsData<T>
        where T : class
    {
        [DataMember]
        public virtual int LanguageId { get; set; }
    }
}
