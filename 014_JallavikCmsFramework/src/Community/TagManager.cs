/*
 * Manages tags through an ITagManager service: add, update, delete, single lookup, criteria
 * listing, attaching a tag to an object, building a tag cloud, and listing the tags of an object.
 * The service is created by ObjectFactory from RequestInformation on first use and reused
 * afterwards. Each method logs an exception through EkException.LogException and rethrows it with
 * throw;, keeping the original stack trace.
 */
namespace Jallavik.Cms.Framework.Community
{
    using static Jallavik.Cms.ObjectFactory;
    using Jallavik.Cms.Community;
    using System.Collections.Generic;

    using Jallavik.Cms.Common;

    public class TagManager : CmsApi<TagManager>
    {
        /// <summary>
        /// Null until TagManagerService is first read, then cached.
        /// </summary>
        private ITagManager _tagManagerService;
        public TagManager() { }
        public TagManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The assignment expression stores and returns the new service on the first read. Later
        /// reads return the stored one.
        /// </summary>
        protected ITagManager TagManagerService
        {
            get
            {
                if (_tagManagerService == null)
                {
                    return _tagManagerService = ObjectFactory.GetTagManager(RequestInformation);
                }
                else
                    return _tagManagerService;
            }
        }

        public TagData Add(TagData tagData)
        {
            try
            {
                return TagManagerService.Add(tagData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public TagData Update(TagData tagData)
        {
            try
            {
                return TagManagerService.Update(tagData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Delete(long id)
        {
            try
            {
                TagManagerService.Delete(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public TagData GetItem(long id)
        {
            try
            {
                return TagManagerService.GetItem(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<TagData> GetList(TagCriteria criteria)
        {
            try
            {
                return TagManagerService.GetList(criteria);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public long Tag(string tag, long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            try
            {
                // The public name differs from the service's: Tag calls TagObject and returns its
                // long result unchanged.
                return TagManagerService.TagObject(tag, objectId, objectType);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public TagCloud GetTagCloud(TagCloudRequestData request, out int totalRecords)
        {
            try
            {
                // totalRecords is filled by the service's out parameter. If the service throws,
                // the exception is rethrown, so the caller never reads it.
                return TagManagerService.GetTagCloud(request, out totalRecords);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<TagData> GetTags(long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            try
            {
                // Looks up tags by object id and type, the same pair that Tag takes.
                return TagManagerService.GetTags(objectId, objectType);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
