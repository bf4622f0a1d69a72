using System.Collections.Generic;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// The related-query interface for this search engine. It stores nothing, and every member
    /// throws NotImplementedException.
    /// </summary>
    public class CmsRelatedQuery : IRelatedQuery
    {
        /// <summary>
        /// This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.
        /// </summary>
        public RelatedQuery Add(RelatedQuery data)
        {
            // Callers must not rely on any member here. Each call throws instead of returning an
            // empty result.
            throw new System.NotImplementedException("This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.");
        }

        /// <summary>
        /// This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.
        /// </summary>
        public List<RelatedQuery> Add(List<RelatedQuery> data)
        {
            throw new System.NotImplementedException("This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.");
        }

        /// <summary>
        /// This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.
        /// </summary>
        public void Delete(string id)
        {
            throw new System.NotImplementedException("This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.");
        }

        /// <summary>
        /// This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.
        /// </summary>
        public List<RelatedQuery> GetByQuery(string query)
        {
            throw new System.NotImplementedException("This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.");
        }

        /// <summary>
        /// This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.
        /// </summary>
        public RelatedQuery GetItem(string id)
        {
            throw new System.NotImplementedException("This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.");
        }

        /// <summary>
        /// This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.
        /// </summary>
        public List<RelatedQuery> GetList(string language, int page, int size, out int total)
        {
            // The out parameter is never assigned before the throw, so a caller gets no total from
            // this method.
            throw new System.NotImplementedException("This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.");
        }

        /// <summary>
        /// This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.
        /// </summary>
        public void Update(RelatedQuery data)
        {
            throw new System.NotImplementedException("This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.");
        }

        /// <summary>
        /// This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.
        /// </summary>
        public void Update(List<RelatedQuery> data)
        {
            throw new System.NotImplementedException("This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.");
        }

        /// <summary>
        /// This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.
        /// </summary>
        public bool VerifyDuplicate(RelatedQuery data)
        {
            throw new System.NotImplementedException("This method is not implemented on CMS Search. It's supported for EPiServer Find Integration only.");
        }
    }
}
