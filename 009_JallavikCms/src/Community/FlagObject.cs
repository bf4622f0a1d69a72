/*
 * Manages flag entries attached to CMS objects. Writes go through EkContent to add, update or
 * remove an entry, while reads go through a FlagObjectDal that is created on first use and queries
 * by FlagCriteria. Add and Update first run ValidateDataObject, which fills in the flagging user
 * or visitor from the request when the entry names neither. For content objects it also checks
 * that the content exists before base validation runs. GetItem is GetList with a single-id filter,
 * and any read needs RequestInformation to be set first.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.BusinessObjects;
using Jallavik.Cms.Community;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Community
{
    public class FlagObject : CmsBusinessObject, IFlagManager
    {
        #region Private members

        /// <summary>
        /// Created on first access through flagObjectDal and then reused for the lifetime of this
        /// object.
        /// </summary>
        private FlagObjectDal _flagObjectDal = null;

        #endregion

        #region Constructors

        public FlagObject()
        {
            
        }

        public FlagObject(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        #endregion

        #region Private properties

        private FlagObjectDal flagObjectDal
        {
            get
            {
                if (_flagObjectDal == null)
                {
                    if (RequestInformation == null)
                    {
                        // An instance made with the parameterless constructor and never given
                        // RequestInformation fails here on its first read, before any data layer
                        // is built.
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _flagObjectDal = new FlagObjectDal(RequestInformation);
                }

                return _flagObjectDal;
            }
        }

        #endregion
        
        #region Public methods

        /// <summary>
        /// Adds the specified flag entry. 
        /// </summary>
        /// <param name="objectFlagData"></param>
        public ObjectFlagData Add(ObjectFlagData objectFlagData)
        {
            Log.WriteStartMethod();
            try
            {
                // Validation can change objectFlagData by filling in its user or visitor id, so
                // those defaults are what gets stored and what the caller gets back.
                this.ValidateDataObject(objectFlagData);
                Content.EkContent ekContent = new EkContent(this.RequestInformation);
                // The id returned by AddFlagObject is stored in Id, and
                // the same instance that was passed in is returned.
                objectFlagData.Id = ekContent.AddFlagObject(objectFlagData);
                return objectFlagData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates the specified flag entry. 
        /// </summary>
        /// <param name="objectFlagData"></param>
        public ObjectFlagData Update(ObjectFlagData objectFlagData)
        {
            Log.WriteStartMethod();
            try
            {
                // The same defaults and content-existence check as in Add apply here; an unknown
                // content id raises CmsException and nothing is updated.
                this.ValidateDataObject(objectFlagData);
                Jallavik.Cms.Content.EkContent cont = new Jallavik.Cms.Content.EkContent(RequestInformation);
                cont.UpdateFlagObject(objectFlagData);
                return objectFlagData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes the specified flag entry.
        /// </summary>
        /// <param name="id">The flag entry Id</param>
        public void Delete(long id)
        {
            Log.WriteStartMethod();           
            try
            {
                // Delete runs no validation, and the id is passed straight to RemoveFlagObject.
                EkContent content = new Content.EkContent(RequestInformation);
                content.RemoveFlagObject(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion

        protected override void ValidateDataObject<T>(CmsData<T> data)
        {
            // Data of any other type gives null here and falls through to the exception below, so
            // base validation never runs for it.
            ObjectFlagData flagData = data as ObjectFlagData;
            if (flagData != null)
            {
                // A user or visitor id that the caller supplied is kept as it is. Only when both
                // are unset is identity taken from the request, and a logged-in user id (greater
                // than 0) wins over the client GUID. For example, a request UserId of 42 sets
                // UserId to 42 and leaves VisitorID untouched.
                if ((flagData.UserId == 0) && (flagData.VisitorID == ""))
                {
                    if (this.RequestInformation.UserId > 0)
                    {
                        flagData.UserId = this.RequestInformation.UserId;
                    }
                    else
                    {
                        // If the request has neither a user id nor a GUID, the entry stays without
                        // an identity and validation goes on.
                        if (!String.IsNullOrEmpty(this.RequestInformation.ClientTellaraGUID))
                        {
                            flagData.VisitorID = this.RequestInformation.ClientTellaraGUID;
                        }
                    }
                }
                if (flagData.ObjectType == EkEnumeration.CMSObjectTypes.Content)
                {
                    // Only Content-type objects are checked for existence; flags on other object
                    // types pass without a lookup.
                    if (ObjectFactory.GetContent().GetItem(flagData.ObjectId, false) == null)
                    {
                        throw new CmsException(GetMessage("the contentid specified is not valid"));
                    }
                }

            }
            else
            {
                throw new CmsException("data is not an instance of ObjectFlagData.");
            }
            // Base validation runs after the identity defaults are filled in, so it sees the
            // completed entry.
            base.ValidateDataObject(data);
        }

        #region IFlagManager Members
        public ObjectFlagData GetItem(long id)
        {
            Log.WriteStartMethod();
            try
            {
                FlagCriteria criteria = new FlagCriteria();
                criteria.AddFilter(ObjectFlagDataProperty.FlagEntryId, CriteriaFilterOperator.EqualTo, id);
                // GetList also writes the total row count into criteria.PagingInfo. Here only the
                // first match is used, and null is returned when no row has this id.
                List<ObjectFlagData> flagData = this.GetList(criteria);
                if (flagData.Count > 0)
                {
                    return flagData[0];
                }
                return null;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        public List<ObjectFlagData> GetList(FlagCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                return flagObjectDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// The ref parameter is never reassigned, so the caller's reference is unchanged, though
        /// GetList still updates the paging total on that same criteria object.
        /// </summary>
        List<ObjectFlagData> IFlagManager.GetListRef(ref FlagCriteria criteria)
        {
            return this.GetList(criteria);
        }
        #endregion
    }
}
