namespace Jallavik.Cms.Device
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Jallavik.Cms;
    using Jallavik.Cms.Device.DataIO;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings.Mobile;

    /// <summary>
    /// Represents Jallavik.Cms.Device.CmsDeviceConfiguration
    /// </summary>
    public class CmsDeviceConfiguration : CmsBusinessObject, ICmsDeviceConfiguration
    {

        #region Constructor

        public CmsDeviceConfiguration()
        {
        }

        public CmsDeviceConfiguration(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion

        #region Private Helper Methods
        private CmsDeviceConfigurationDal _dalInstance;

        /// <summary>
        /// The DAL is created on first use and reused. The parameterless constructor leaves
        /// RequestInformation unset, so it must be assigned before any call that reaches the DAL,
        /// or this throws.
        /// </summary>
        private CmsDeviceConfigurationDal CmsDeviceConfigurationDal
        {
            get
            {
                // DAL member is private and only publicly exposed via this property, which 
                // ensures DAL is instantiated and reused in lazy fashion.
                if (_dalInstance == null)
                {
                    if (this.RequestInformation == null)
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");

                    _dalInstance = new CmsDeviceConfigurationDal(this.RequestInformation);
                }
                return _dalInstance;
            }
        }
        #endregion

        #region Public Methods
        /// <summary>
	    /// Adds a CmsDeviceConfigurationData object to the SqlDatabase.
	    /// </summary>
	    /// <param name="DeviceConfiguration">The CmsDeviceConfigurationData object to be added.</param>
        /// <returns>long of the item added</returns>
        public long Add(CmsDeviceConfigurationData DeviceConfiguration)
	    {
            // Permissions are checked before validation, so an unauthorized caller fails before
            // the data is examined.
            ValidatePermissions();
		
            ValidateDataObject(DeviceConfiguration);

            return (this.CmsDeviceConfigurationDal.Save(DeviceConfiguration));
	    }

        /// <summary>
	    /// Updates a CmsDeviceConfigurationData object to the SqlDatabase.
	    /// </summary>
	    /// <param name="DeviceConfiguration">The CmsDeviceConfigurationData object to be updated.</param>
        /// <returns>long of the item updated</returns>
        public long Update(CmsDeviceConfigurationData DeviceConfiguration)
	    {
            ValidatePermissions();

            ValidateDataObject(DeviceConfiguration);

            // Add and Update share the same Save path.
            return (this.CmsDeviceConfigurationDal.Save(DeviceConfiguration));
	    }

        /// <summary>
	    /// Deletes a CmsDeviceConfigurationData object to the SqlDatabase.
	    /// </summary>
	    /// <param name="id">The CmsDeviceConfigurationData id to be deleted.</param>
	    public void Delete(long id)
	    {
            ValidatePermissions();
		
            this.CmsDeviceConfigurationDal.Delete(id);
	    }

        /// <summary>
	    /// Gets a single CmsDeviceConfigurationData object from the SqlDatabase.
	    /// </summary>
	    /// <param name="id">The id field.</param>
	    /// <returns>The matching CmsDeviceConfigurationData object or null if no matches are found.</returns>
        public CmsDeviceConfigurationData GetItem(long id)
	    {
            // Single lookup done as an Id filter through GetList. The first match is returned, or
            // null if none.
            CmsDeviceConfigurationCriteria criteria = new CmsDeviceConfigurationCriteria();
            criteria.AddFilter(CmsDeviceConfigurationProperty.Id, CriteriaFilterOperator.EqualTo, id);

		    List<CmsDeviceConfigurationData> itemList = this.GetList(criteria);
            if (itemList.Count > 0)
			    return itemList[0];
            else
			    return null;
	    }

        /// <summary>
	    /// Gets a list of CmsDeviceConfigurationData objects matching specified criteria from the SqlDatabase.
	    /// </summary>
        /// <param name="criteria">An Jallavik.Cms.Common.Criteria(Of CmsDeviceConfigurationProperty) object containing the filter and sort criteria.</param>
	    /// <returns>A list of CmsDeviceConfigurationData objects matching the supplied criteria or a empty list if no matches are found.</returns>
        public List<CmsDeviceConfigurationData> GetList(CmsDeviceConfigurationCriteria criteria)
        {
            return (this.CmsDeviceConfigurationDal.GetList(criteria));
        }
        List<CmsDeviceConfigurationData> ICmsDeviceConfiguration.GetListRef(ref CmsDeviceConfigurationCriteria criteria)
        {
            return (this.GetList(criteria));
        }

        /// <summary>
	    /// Saves multiple CmsDeviceConfigurationData objects to the SqlDatabase.
	    /// </summary>
	    /// <param name="DeviceConfigurations">The CmsDeviceConfigurationData objects to be saved.</param>
        public void Reorder(List<CmsDeviceConfigurationData> DeviceConfigurations)
        {
            // Permissions are checked once for the whole batch.
            ValidatePermissions();
		
            // Items are validated and saved one at a time. A failure partway leaves the earlier
            // items saved.
            foreach(CmsDeviceConfigurationData DeviceConfiguration in DeviceConfigurations)
		    {
                ValidateDataObject(DeviceConfiguration);

                this.CmsDeviceConfigurationDal.Save(DeviceConfiguration);
		    }
        }

        public string GetDeviceTemplate(string url, string deviceModel, string deviceOs, string deviceType)
        {
            string strTemplate = String.Empty;
            string queryString = String.Empty;
            string strUrl = String.Empty;
            string sitePath = RequestInformation.SitePath;
            long breakpointId = 0;
            DeviceBreakpointData breakpointInfo = null;

            // An empty or Unknown model returns an empty string without touching the database.
            if (String.IsNullOrEmpty(deviceModel) || deviceModel == EkEnumeration.DefaultDeviceModels.Unknown.ToString())
            {
                return strTemplate;
            }
            else
            {
                // The breakpoint ID stays 0 when the current user has no breakpoint.
                breakpointInfo = UserContext.GetCurrentUserDeviceBreakpoints();
                if (breakpointInfo != null)
                {
                    breakpointId = breakpointInfo.Id;
                }

                // Only the path part is matched, and the query string, with its '?', is appended
                // back to the found template. For example, "/Site/page.aspx?id=5" with site path
                // "/Site/" looks up "page.aspx" and returns "/Site/" + template + "?id=5".
                if (url.IndexOf("?") > -1)
                {
                    strUrl = url.Substring(0, url.IndexOf("?"));
                    queryString = url.Substring(url.IndexOf("?"), (url.Length - url.IndexOf("?")));
                    strTemplate = this.CmsDeviceConfigurationDal.GetDeviceTemplate(deviceModel, deviceOs, deviceType, GetTempUrl(strUrl, sitePath), breakpointId);
                }
                else
                {
                    strTemplate = this.CmsDeviceConfigurationDal.GetDeviceTemplate(deviceModel, deviceOs, deviceType, GetTempUrl(url, sitePath), breakpointId);
                }

                // An empty result means no match, and the caller gets an empty string without the
                // site path.
                if (!String.IsNullOrEmpty(strTemplate))
                {
                    strTemplate = sitePath + strTemplate + queryString;
                }
            }

            return strTemplate;
        }

        string GetTempUrl(string argUrl, string argSitePath)
        {
            String returnValue = String.Empty;
            char[] charToTrim = { '/' };
            // Lower-cased, and the site path is also lower-cased, so the site path is removed
            // regardless of case.
            returnValue = argUrl.ToLower();

            if (argSitePath == "/")
            {
                // With a root site path, only leading slashes are trimmed. For example,
                // "/About.aspx" becomes "about.aspx".
                returnValue = returnValue.TrimStart(charToTrim);
            }
            else
            {
                // Every occurrence of the site path is removed, not only a leading one.
                returnValue = returnValue.Replace(argSitePath.ToLower(), String.Empty);
            }
            
            return returnValue;
        }

        #endregion
    }
}
