namespace Jallavik.Cms.Messaging
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// a collection of messages
    /// </summary>
    [Serializable]
    public class CmsMessageDataCollection : CmsLocalizedDataCollection<CmsMessageData>
    {
        /// <summary>
        /// Instantiate a new CmsMessageDataCollection object.
        /// </summary>
        public CmsMessageDataCollection()
        {
        }

        /// <summary>
        /// Instantiate a new CmsMessageDataCollection object.
        /// </summary>
        /// <param name="defaultLanguageId">The ID of the language to use if all requests fail.</param>
        public CmsMessageDataCollection(int defaultLanguageId) : base(defaultLanguageId)
        {
        }

        /// <summary>
        /// Instantiate a new CmsMessageDataCollection object given a list of CmsMessageData objects.
        /// </summary>
        /// <param name="list">A list of CmsMessageData</param>
        public CmsMessageDataCollection(List<CmsMessageData> list) : base(list)
        {
        }

        /// <summary>
        /// Instantiate a new CmsMessageDataCollection object given a list of CmsMessageData objects.
        /// </summary>
        /// <param name="list">A list of CmsMessageData</param>
        /// <param name="defaultLanguageId">The ID of the language to use if all requests fail.</param>
        public CmsMessageDataCollection(List<CmsMessageData> list, int defaultLanguageId) : base(list, defaultLanguageId)
        {
        }

    }
}
