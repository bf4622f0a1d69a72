/*
 * Describes a query that finds a library item's content id from a file URL and item language, the
 * row holding that id, and a result wrapper that maps the raw status to a typed enum, with
 * UnParseable as the fallback.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetLibraryDetailFromUrlParameter : QueryParameter
    {
        [DataMember]
        public Int32? LibraryItemLanguage { get; set; }

        [DataMember]
        public string LibraryFileUrl { get; set; }
    }    

    [Serializable]
    [DataContract]
    public class GetLibraryDetailFromUrlEntity
    {
        /// <summary>
        /// Nullable; a missing value comes back as null, not zero.
        /// </summary>
        [DataMember]
        public Int64? ContentId { get; set; }
    }
        
    [Serializable]
    [DataContract]
    public class GetLibraryDetailFromUrlResult : QueryResult<GetLibraryDetailFromUrlEntity>
    {
        public GetLibraryDetailFromUrlExecutionResult GetExecutionResult()
        {
            var isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out GetLibraryDetailFromUrlExecutionResult result);

            return (isParseable) ? result : GetLibraryDetailFromUrlExecutionResult.UnParseable;
        }
    }
}
