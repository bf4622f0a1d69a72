/*
 * Adds, updates, deletes and reads the custom property values attached to one CMS object, keyed by
 * object id, language, object type and property id. Reads go to a lazily created data-access
 * instance. Each write first validates the row, then runs every registered strategy's "before"
 * hook, then writes through CustomPropertyObjectDal, and finally runs every strategy's "after"
 * hook. Validation also loads the property definition, so that the stored values are checked
 * against the property's declared data type.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Web.Script.Serialization;

using Microsoft.Practices.EnterpriseLibrary.Validation;

using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Interfaces.Context;
using Jallavik.Cms.DataIO.LicenseManager;
using Jallavik.Cms.BusinessObjects;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Search;


#region Jallavik.Cms.Core.CustomProperty
namespace Jallavik.Cms.Core.CustomProperty
{
    public class CustomPropertyObjectBL : CmsBusinessObject, ICustomPropertyObject
    {
        #region Members

        /// <summary>
        /// Created on first use by GetRWinstance and kept for the life of this business object.
        /// </summary>
        private CustomPropertyObjectDal _customPropertyObjectDal;
        #endregion
        #region Getters/Setters

        public CustomPropertyObjectData GetItem(long objectId, int languageId, Jallavik.Cms.Common.EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId)
        {
            return GetRWinstance.GetItem(objectId, languageId, propertyId, cmsObjectType);
        }

        public List<CustomPropertyObjectData> GetList(long objectId, int languageId, Jallavik.Cms.Common.EkEnumeration.CustomPropertyObjectType cmsObjectType,Jallavik.Cms.PagingInfo paging)
        {
            return GetRWinstance.GetList(objectId, languageId, cmsObjectType, paging);
        }

        #endregion
        #region CRUD

        /// <summary>
        /// Because validation runs first, a row with any zero key, or with a value of the wrong
        /// type, throws before any strategy is called or anything is written. The same object that
        /// is passed in is returned.
        /// </summary>
        public CustomPropertyObjectData Add(CustomPropertyObjectData data)
        {
            ValidateRow(EkEnumeration.EditMode.AddToDB, data);
            OnBeforeAdd(data);
            CustomPropertyObjectDal.Add(data);
            OnAfterAdd(data);
            return data;
        }

        public CustomPropertyObjectData Update(CustomPropertyObjectData data)
        {
            // Reads the stored row under the new row's keys before validating it.
            CustomPropertyObjectData oldRow = this.GetItem(data.ObjectId, data.LanguageId, data.CmsObjectType, data.PropertyId);
            ValidateRow(EkEnumeration.EditMode.Update, data,oldRow);
                       
            OnBeforeUpdate(data);
            CustomPropertyObjectDal.Update(data);
            OnAfterUpdate(data);
            return data;
        }

        public void Delete(long objectId, int languageId, Jallavik.Cms.Common.EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId)
        {
            CustomPropertyObjectData oldRow = GetItem(objectId, languageId, cmsObjectType, propertyId);
            // With DeleteFromDB, ValidateRow does no checks, because its checks run only for
            // AddToDB and Update. A delete therefore goes straight to the strategies.
            ValidateRow(EkEnumeration.EditMode.DeleteFromDB, null, oldRow);
            OnBeforeDelete(objectId, languageId, cmsObjectType, propertyId);
            CustomPropertyObjectDal.Delete(objectId, languageId, cmsObjectType, propertyId);
            OnAfterDelete(objectId, languageId, cmsObjectType, propertyId);
        }
        #endregion
        #region Private methods
        /// <summary>
        /// Lazy getter: the first call creates the data-access object, and later calls reuse the
        /// same instance.
        /// </summary>
        private CustomPropertyObjectDal GetRWinstance
        {
            get { if (_customPropertyObjectDal == null) { _customPropertyObjectDal = new CustomPropertyObjectDal(); } return _customPropertyObjectDal; }
        }
        private List<CustomPropertyStrategy> _strategies;
        /// <summary>
        /// Loaded once per instance from ObjectFactory using the "CustomProperty" key, then cached.
        /// Every hook method below walks this same list in order.
        /// </summary>
        private List<CustomPropertyStrategy> Strategies
        {
            get
            {
                if (_strategies == null)
                {
                    _strategies = ObjectFactory.GetJallavikStrategyList<CustomPropertyStrategy>("CustomProperty");
                }
                return _strategies;
            }
        }
        private void OnBeforeAdd(CustomPropertyObjectData data)
        {
            foreach (CustomPropertyStrategy s in Strategies)
            {
                // Each strategy gets its own fresh event args, so a value set by one strategy is
                // not seen by the next.
                CmsEventArgs e = new CmsEventArgs();
                s.OnBeforeAddCustomPropertyObject(data, e);
                // GetCurrentMethod().Name gives "OnBeforeAdd" here. CheckCancelAction runs after
                // each strategy's hook and before the data-access write.
                s.CheckCancelAction(MethodInfo.GetCurrentMethod().Name, e);
            }
        }

        private void OnAfterAdd(CustomPropertyObjectData data)
        {
            foreach (CustomPropertyStrategy s in Strategies)
            {
                // After-hooks pass fresh args and make no cancel check, since the write has
                // already happened.
                s.OnAfterAddCustomPropertyObject(data, new CmsEventArgs());
            }
        }

        private void OnBeforeUpdate(CustomPropertyObjectData data)
        {
            foreach (CustomPropertyStrategy s in Strategies)
            {
                CmsEventArgs e = new CmsEventArgs();
                s.OnBeforeUpdateCustomPropertyObject(data, e);
                // Same pattern as the add path, reporting "OnBeforeUpdate" as the method name.
                s.CheckCancelAction(MethodInfo.GetCurrentMethod().Name, e);
            }
        }

        private void OnAfterUpdate(CustomPropertyObjectData data)
        {
            foreach (CustomPropertyStrategy s in Strategies)
            {
                s.OnAfterUpdateCustomPropertyObject(data, new CmsEventArgs());
            }
        }

        private void OnBeforeDelete(long objectId, int languageId, Jallavik.Cms.Common.EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId)
        {
            foreach (CustomPropertyStrategy s in Strategies)
            {
                CmsEventArgs e = new CmsEventArgs();
                s.OnBeforeDeleteCustomPropertyObject(objectId, languageId, cmsObjectType, propertyId, e);
                // Runs before CustomPropertyObjectDal.Delete, so whatever CheckCancelAction does
                // with these args happens while the row still exists.
                s.CheckCancelAction(MethodInfo.GetCurrentMethod().Name, e);
            }
        }

        private void OnAfterDelete(long objectId, int languageId, Jallavik.Cms.Common.EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId)
        {
            foreach (CustomPropertyStrategy s in Strategies)
            {
                s.OnAfterDeleteCustomPropertyObject(objectId, languageId, cmsObjectType, propertyId, new CmsEventArgs());
            }
        }

        /// <summary>
        /// oldRow defaults to null, so callers such as Add can leave it out.
        /// </summary>
        private void ValidateRow(EkEnumeration.EditMode editMode, CustomPropertyObjectData newRow, CustomPropertyObjectData oldRow = null)
        {
            if ((editMode == EkEnumeration.EditMode.AddToDB) || (editMode == EkEnumeration.EditMode.Update))
            {
                // The key checks run in this order and stop at the first failure. For example,
                // PropertyId 5 with ObjectId 0 throws "Object Id cannot be zero." and the later
                // checks never run.
                if (newRow.PropertyId == 0)
                {
                    throw new Exception("Property Id cannot be zero.");
                }
                if (newRow.ObjectId == 0)
                {
                    throw new Exception("Object Id cannot be zero.");
                }
                // Compares the enum with the literal 0, so the enum member whose value is zero is
                // rejected.
                if (newRow.CmsObjectType == 0)
                {
                    throw new Exception("Invalid Object Type.");
                }
                if (newRow.LanguageId == 0)
                {
                    throw new Exception("Incorrect Language selected");
                }
                CustomPropertyData cdata = new CustomPropertyData();
                CustomPropertyBL cBL = new CustomPropertyBL();
                // Fetches the property definition in the row's language; its PropertyDataType
                // decides which value-type check applies.
                cdata = cBL.GetItem(newRow.PropertyId, newRow.LanguageId);
                // The return value is not used, so only a thrown exception stops the add or
                // update.
                IsValidValueType(newRow.Items, cdata.PropertyDataType);
            }
        }
        /// <summary>
        /// Checks every item against one declared type. Types other than Boolean, Numeric, String
        /// and Date get no check, and an empty list passes every branch.
        /// </summary>
        private bool IsValidValueType(List<CustomPropertyObjectItemData> valueList, EkEnumeration.CustomPropertyItemDataType type)
        {
            bool isValid = true;

            if (type == EkEnumeration.CustomPropertyItemDataType.Boolean)
            {
                foreach (CustomPropertyObjectItemData str in valueList)
                {
                    // Compares the runtime type exactly. A Boolean property holding the string
                    // "true" fails, because typeof(string) is not typeof(bool); only a boxed bool
                    // passes.
                    if (!str.PropertyValue.GetType().Equals(typeof(bool)))
                    {
                        throw new Exception("Incorrect Value Type");

                    }
                }
            }

            if (type == EkEnumeration.CustomPropertyItemDataType.Numeric)
            {
                foreach (CustomPropertyObjectItemData str in valueList)
                {
                    // Unlike the other branches, this one does not compare runtime types; it
                    // leaves the decision to EkFunctions.IsNumeric.
                    if (!EkFunctions.IsNumeric(str.PropertyValue))
                    {

                        throw new Exception("Incorrect Value Type");
                    }
                }
            }

            if (type == EkEnumeration.CustomPropertyItemDataType.String)
            {
                foreach (CustomPropertyObjectItemData str in valueList)
                {
                    if (!str.PropertyValue.GetType().Equals(typeof(string)))
                    {
                        throw new Exception("Incorrect Value Type");

                    }
                }
            }

            if (type == EkEnumeration.CustomPropertyItemDataType.Date)
            {
                foreach (CustomPropertyObjectItemData str in valueList)
                {
                    // Only a boxed DateTime passes; text that merely looks like a date is
                    // rejected.
                    if (!str.PropertyValue.GetType().Equals(typeof(DateTime)))
                    {
                        throw new Exception("Incorrect Value Type");
                    }
                }
            }

            // Any mismatch throws before this point, so the method returns true whenever it
            // returns.
            return isValid;
        }
        #endregion
    }
}
#endregion
