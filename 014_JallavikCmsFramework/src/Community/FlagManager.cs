/*
 * Exposes object flags through add, update, delete, single-item and list operations, forwarding
 * each call to a flag service obtained from ObjectFactory. Every public method sends a failure to
 * EkException.LogException and rethrows it unchanged. The service is built from RequestInformation
 * on first access and reused by later calls on this instance.
 */
using Jallavik.Cms.Community;
using static Jallavik.Cms.ObjectFactory;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Community
{
    /// <summary>
    /// Provides access to ObjectFlags.
    /// </summary>
    public class FlagManager : CmsApi<FlagManager>
    {
        /// <summary>
        /// Null until FlagManagerService is first read, then shared by every method of this
        /// instance.
        /// </summary>
        private IFlagManager _flagManagerService;

        public FlagManager()
            : base()
        {
        }

        public FlagManager(Jallavik.Cms.Framework.ApiAccessMode mode)
            : base(mode)
        {
        }

        protected IFlagManager FlagManagerService
        {
            get
            {
                // Only the first read calls ObjectFactory, so RequestInformation is read at that
                // point and not again.
                if (_flagManagerService == null)
                    return _flagManagerService = ObjectFactory.GetFlagManager(RequestInformation);
                else
                    return _flagManagerService;
            }
        }

        public ObjectFlagData Add(ObjectFlagData objectFlagData)
        {
            try
            {
                return FlagManagerService.Add(objectFlagData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public ObjectFlagData Update(ObjectFlagData objectFlagData)
        {
            try
            {
                return FlagManagerService.Update(objectFlagData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Takes the flag record's id. It is not range-checked here.
        /// </summary>
        public void Delete(long objectFlagId)
        {
            try
            {
                FlagManagerService.Delete(objectFlagId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public ObjectFlagData GetItem(long objectFlagId)
        {
            try
            {
                return FlagManagerService.GetItem(objectFlagId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// criteria is forwarded as given, so a null criteria object is left for the service to
        /// handle.
        /// </summary>
        public List<ObjectFlagData> GetList(FlagCriteria criteria)
        {
            try
            {
                return FlagManagerService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
