/*
 * Manages flag definitions for the community area by checking the caller's roles and the
 * definition's content, then passing the work to a FlagDefinitionDal built lazily from
 * RequestInformation. Add and Update run IsAdminRole on the incoming Hidden value before touching
 * storage. Update also checks the stored Hidden value, and Delete checks only the stored one. Add
 * and Update then run ValidateFlagDefData, which throws on bad content. GetList treats an Id
 * filter in its criteria as a user id and first asks the data layer whether the current user may
 * view that profile. RequestInformation must be set before any data access.
 */
namespace Jallavik.Cms.Community
{
    using System;
    using System.Collections.Generic;
    using Cms.Common;
    using Jallavik.Cms.Community.Data;
    using User;

    /// <summary>
    /// Flag definition manager class.
    /// </summary>
    public class FlagDefinition : CmsBusinessObject, Flag.IFlagDefinitionManager
    {
        #region data access layer property

        /// <summary>
        /// Created on the first read of flagDefinitionDal and reused for every later call on this
        /// instance.
        /// </summary>
        private FlagDefinitionDal _flagDefinitionDal = null;

        private FlagDefinitionDal flagDefinitionDal
        {
            get
            {
                // The data layer is built once per instance. A null RequestInformation throws
                // InvalidObjectException, so with the parameterless constructor RequestInformation
                // must be assigned before any CRUD call.
                if (this._flagDefinitionDal == null)
                {
                    if (this.RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    this._flagDefinitionDal = new FlagDefinitionDal(this.RequestInformation);
                }
                return this._flagDefinitionDal;
            }
        }

        #endregion

        #region protected service variables

        private User.EkUser _userApi = null;

        /// <summary>
        /// Created on first read from the current RequestInformation and cached for the lifetime of
        /// the instance.
        /// </summary>
        protected EkUser UserApi
        {
            get
            {
                if (this._userApi == null)
                {
                    this._userApi = new EkUser(this.RequestInformation);
                }
                return this._userApi;
            }
        }

        #endregion

        #region  constructor


        /// <summary>
        /// Leaves RequestInformation unset; it must be assigned before any member that reaches the
        /// data layer.
        /// </summary>
        public FlagDefinition()
        {
        }

        public FlagDefinition(Cms.Common.EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion

        #region CRUD 

        #region Add

        /// <summary>
        /// Checks permission for the Hidden value before validation, so a caller without the needed
        /// role gets a CmsException even for invalid data. When validation passes, it returns
        /// whatever the data layer's Add returns.
        /// </summary>
        public FlagDefData Add(FlagDefData flagDefinitionData)
        {
            Instrumentation.Log.WriteStartMethod();
            // Runs outside the try block, so no end-of-method log entry is written when the
            // permission check throws.
            IsAdminRole(flagDefinitionData.Hidden);
            try
            {
                if (ValidateFlagDefData(flagDefinitionData))
                {
                    return this.flagDefinitionDal.Add(flagDefinitionData);
                }
                else
                {
                    return null;
                }

            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        #endregion

        #region Update

        /// <summary>
        /// Same checks and order as Add; the Hidden flag on both the incoming data and the stored
        /// definition decides which roles may update.
        /// </summary>
        public FlagDefData Update(FlagDefData flagDefinitionData)
        {
            Instrumentation.Log.WriteStartMethod();
            IsAdminRole(flagDefinitionData.Hidden);
            // Loads the stored definition by Id so the permission rule also covers the Hidden
            // value already saved. Example: stored Hidden true and incoming Hidden false need both
            // IsAdminRole(false) and IsAdminRole(true) to pass, which together require IsAdmin.
            Flag.FlagDefinitionCriteria storedCriteria = new Flag.FlagDefinitionCriteria();
            storedCriteria.AddFilter(FlagDefinitionProperty.Id, CriteriaFilterOperator.EqualTo, flagDefinitionData.Id);
            List<FlagDefData> storedList = this.flagDefinitionDal.GetList(storedCriteria);
            // With no stored row the second check is skipped, and the update still goes on to
            // validation and the data layer.
            if (storedList.Count > 0)
            {
                IsAdminRole(storedList[0].Hidden);
            }
            try
            {
                if (ValidateFlagDefData(flagDefinitionData))
                {
                    return this.flagDefinitionDal.Update(flagDefinitionData);
                }
                else
                {
                    return null;
                }

            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        #endregion

        #region GetItem

        /// <summary>
        /// Reads the data layer with an Id filter, as Update does; GetList would check the id as a
        /// user id and report an existing definition missing.
        /// </summary>
        public FlagDefData GetItem(long id)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                Flag.FlagDefinitionCriteria criteria = new Flag.FlagDefinitionCriteria();
                criteria.AddFilter(FlagDefinitionProperty.Id, CriteriaFilterOperator.EqualTo, id);

                // The first matching row is returned and no match returns null, which Delete
                // treats as nothing to remove. No profile-view check applies on this path.
                List<FlagDefData> flagDefinitionList = this.flagDefinitionDal.GetList(criteria);

                if (flagDefinitionList.Count > 0)
                {
                    return flagDefinitionList[0];
                }
                else
                {
                    return null;
                }
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        #endregion

        #region GetList

        /// <summary>
        /// returns a List of Flag Definition
        /// </summary>
        /// <param name="criteria">FlagDefinitionCriteria. </param>

        public List<FlagDefData> GetList(Flag.FlagDefinitionCriteria criteria)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                // When an Id filter exists, its value is read as a user id and must parse as a
                // long, or a plain Exception is thrown. If the data layer says the current user
                // cannot view that profile, an empty list comes back without querying. Without an
                // Id filter the criteria go to the data layer unchanged.
                CriteriaFilter<FlagDefinitionProperty> filter = criteria.FindFieldFilter(FlagDefinitionProperty.Id);
                if (filter != null)
                {
                    long userId = 0;
                    // The value goes through ToString and TryParse, so a boxed 42 or the string
                    // "42" passes, while "abc" throws.
                    if (!(long.TryParse(filter.Value.ToString(), out userId)))
                    {
                        throw new Exception("User Id Filter value is not a valid long value.");
                    }

                    if (!this.flagDefinitionDal.CanViewUserProfile(userId, this.RequestInformation.UserId))
                    {
                        return new List<FlagDefData>();
                    }

                }
                return this.flagDefinitionDal.GetList(criteria);

            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Explicit interface implementation. The ref parameter is never reassigned, so the
        /// caller's reference still points to the same criteria object afterward.
        /// </summary>
        List<FlagDefData> Flag.IFlagDefinitionManager.GetListRef(ref Flag.FlagDefinitionCriteria criteria)
        {
            return this.GetList(criteria);
        }
        #endregion

        #region Delete

        /// <summary>
        /// deletes a Flag Definition
        /// </summary>
        /// <param name="id">Flag definition id. </param>

        public void Delete(long id)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                // Loading first means the permission rule follows the stored Hidden value; an id
                // that is missing returns silently without deleting.
                FlagDefData definitionData = this.GetItem(id);
                if (definitionData != null)
                {
                    this.IsAdminRole(definitionData.Hidden);
                }
                else
                {
                    return;
                }

                // Reached only after the stored Hidden value has passed IsAdminRole.
                this.flagDefinitionDal.Delete(id);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }


        #endregion 

        #endregion

        /// <summary>
        /// Throws CmsException unless the caller may act on a definition with the given Hidden
        /// value. True allows admins and members of either CommunityCustom13 or CommunityCustom12;
        /// false allows admins only. Despite its name it returns nothing and simply returns when
        /// permitted.
        /// </summary>
        private void IsAdminRole(bool isCommunity)
        {
            if (isCommunity && !this.IsAdmin() && !this.IsARoleMember(Cms.Common.EkEnumeration.CmsRoleIds.CommunityCustom13) && !this.IsARoleMember(Cms.Common.EkEnumeration.CmsRoleIds.CommunityCustom12))
            {
                throw new CmsException(this.GetMessage("com: user does not have permission"));
            }
            else if (!isCommunity && !this.IsAdmin())
            {
                throw new CmsException(this.GetMessage("com: user does not have permission"));
            }
        }

        #region ValidateFlagDefData

        /// <summary>
        /// Throws CmsException for a missing name, a null or empty Items array, or any null or
        /// unnamed item. Throws a plain Exception when the request's content language is not
        /// activated. Returns true when all checks pass and false only for null input.
        /// </summary>
        private bool ValidateFlagDefData(FlagDefData flagDefinitionData)
        {
            if (flagDefinitionData != null)
            {
                if (string.IsNullOrEmpty(flagDefinitionData.Name))
                {
                    throw new CmsException("Flag definition name missing.");
                }
                else if (flagDefinitionData.Items == null || flagDefinitionData.Items.Length == 0)
                {
                    throw new CmsException("Atleast one FlagItemData is required");
                }
                else
                {
                    // Every item is checked, so one unnamed entry among many rejects the whole
                    // definition.
                    foreach (FlagItemData itemData in flagDefinitionData.Items)
                    {
                        if (itemData == null || string.IsNullOrEmpty(itemData.Name))
                        {
                            throw new CmsException("FlagItem name missing");
                        }
                    }
                }

                // Runs after the field checks, so a missing name is reported before an inactive
                // language.
                if (this.Site.GetLanguageDataById(this.RequestInformation.ContentLanguage).Activated == 0)
                {
                    throw new Exception("Invalid/Inactive Language ID.");
                }
                return true;
            }
            return false;
        }

        #endregion
    }
}
