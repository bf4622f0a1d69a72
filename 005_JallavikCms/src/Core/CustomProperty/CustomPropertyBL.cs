/*
 * Business layer for custom property definitions. Reads go straight to a CustomPropertyDal
 * instance that is created on first use. Add, Update and Delete each run the same fixed sequence:
 * validation, strategy before-handlers, a write through static CustomPropertyDal members, then
 * strategy after-handlers. The strategy list is loaded once per instance and shared by all six
 * handlers. An exception from validation or from a before-handler stops the call before the write.
 * The data-type and object-type lists come from enum values, not from storage.
 */
namespace Jallavik.Cms.Core.CustomProperty
{
    using global::System;
    using global::System.Collections.Generic;
    using global::System.Reflection;

    using Jallavik.Cms.Extensibility;

    public class CustomPropertyBL : CmsBusinessObject, ICustomProperty
    {
        private DataIO.CustomPropertyDal _customPropertyDal;
        /// <summary>
        /// Extension strategies registered under the "CustomProperty" key. The field stays null
        /// until Strategies is first read.
        /// </summary>
        private List<CustomPropertyStrategy> _strategies;

        public CustomPropertyBL() { }

        public CustomPropertyBL(Common.EkRequestInformation requestInformation) : base(requestInformation) { }

        #region Properties
        /// <summary>
        /// Loads the strategy list on first access and caches it in _strategies, so later edits on
        /// the same instance reuse it. A new instance loads the list again.
        /// </summary>
        private List<CustomPropertyStrategy> Strategies
        {
            get
            {
                if (_strategies == null)
                {
                    _strategies = ObjectFactory.GetStrategyList<CustomPropertyStrategy>("CustomProperty");
                }

                return _strategies;
            }
        }
        #endregion

        #region Public

        public Common.CustomPropertyData GetItem(long propertyId, int languageId)
        {
            return this.CustomPropertyRW.GetItem(propertyId, languageId);
        }

        public Common.CustomPropertyData GetItem(string propertyName, int languageId, Common.EkEnumeration.CustomPropertyObjectType cmsObjectType)
        {
            return this.CustomPropertyRW.GetItem(propertyName, languageId, cmsObjectType);
        }

        public List<Common.CustomPropertyData> GetList(int languageId, PagingInfo paging)
        {
            return this.CustomPropertyRW.GetList(languageId, paging);
        }

        public List<Common.CustomPropertyData> GetList(Common.EkEnumeration.CustomPropertyObjectType cmsObjectType, int languageId, PagingInfo paging)
        {
            return this.CustomPropertyRW.GetList(cmsObjectType, languageId, paging);
        }

        public List<LanguageData> GetListNonTranslated(long propertyId)
        {
            return this.CustomPropertyRW.GetListNonTranslated(propertyId);
        }

        public List<LanguageData> GetListTranslated(long propertyId)
        {
            return this.CustomPropertyRW.GetListTranslated(propertyId);
        }

        /// <summary>
        /// Creates either a brand-new property or a new language version of an existing one, and
        /// returns the same instance it was given.
        /// </summary>
        public Common.CustomPropertyData Add(Common.CustomPropertyData data)
        {
            this.ValidateRow(Common.EkEnumeration.EditMode.Add, data, null);

            // Runs after validation, so strategies only see rows that passed the name and
            // value-type checks. An exception from any strategy here stops the write.
            this.OnBeforeAdd(data);

            // The branch is chosen by PropertyId. With PropertyId 17 and LanguageId 1036 only the
            // translation is written through AddLanguage. With PropertyId 0 the row goes to Add as
            // a new property.
            if (data.PropertyId > 0)
            {
                DataIO.CustomPropertyDal.AddLanguage(data);
            }
            else
            {
                DataIO.CustomPropertyDal.Add(data);
            }

            this.OnAfterAdd(data);

            return data;
        }

        public Common.CustomPropertyData Update(Common.CustomPropertyData data)
        {
            // The stored row for the same id and language is fetched first and passed to
            // ValidateRow as the old row.
            Common.CustomPropertyData oldData = this.GetItem(data.PropertyId, data.LanguageId);

            this.ValidateRow(Common.EkEnumeration.EditMode.Update, data, oldData);

            this.OnBeforeUpdate(data);

            DataIO.CustomPropertyDal.Update(data);

            this.OnAfterUpdate(data);

            return data;
        }

        public void Delete(long propertyId, int languageId)
        {
            Common.CustomPropertyData oldData = this.GetItem(propertyId, languageId);

            // Delete mode falls outside the Add/Update branch of ValidateRow, so no field checks
            // run. The stored row is still read from the DAL before the handlers fire.
            this.ValidateRow(Common.EkEnumeration.EditMode.Delete, null, oldData);

            this.OnBeforeDelete(propertyId, languageId);

            DataIO.CustomPropertyDal.Delete(propertyId, languageId);

            this.OnAfterDelete(propertyId, languageId);
        }

        public List<Common.EkEnumeration.CustomPropertyItemDataType> GetDataTypeList()
        {
            return Common.EkFunctions.EnumToList<Common.EkEnumeration.CustomPropertyItemDataType>();
        }

        public List<Common.EkEnumeration.CustomPropertyObjectType> GetObjectTypeList()
        {
            return Common.EkFunctions.EnumToList<Common.EkEnumeration.CustomPropertyObjectType>();
        }

        #endregion

        #region Private
        /// <summary>
        /// Instance used for all reads, created on first access. Writes call static members of
        /// CustomPropertyDal and do not go through this instance.
        /// </summary>
        private DataIO.CustomPropertyDal CustomPropertyRW
        {
            get
            {
                if (this._customPropertyDal == null) this._customPropertyDal = new DataIO.CustomPropertyDal();
                return _customPropertyDal;
            }
        }

        #region Strategy Handlers

        /// <summary>
        /// Gives each strategy a fresh CmsEventArgs and lets it see the row. It then passes the
        /// handler name (OnBeforeAdd here) and those args to CheckCancelAction before moving to the
        /// next strategy. Strategies therefore run in list order, and an exception from one skips
        /// the rest and the write.
        /// </summary>
        private void OnBeforeAdd(Common.CustomPropertyData data)
        {
            foreach (CustomPropertyStrategy s in this.Strategies)
            {
                CmsEventArgs eventArgs = new CmsEventArgs();

                s.OnBeforeAddCustomProperty(data, eventArgs);

                s.CheckCancelAction(MethodInfo.GetCurrentMethod().Name, eventArgs);
            }
        }

        /// <summary>
        /// After-handlers get new args that are never inspected afterwards, and the row is already
        /// written when they run.
        /// </summary>
        private void OnAfterAdd(Common.CustomPropertyData data)
        {
            foreach (CustomPropertyStrategy s in this.Strategies)
            {
                s.OnAfterAddCustomProperty(data, new CmsEventArgs());
            }
        }

        private void OnBeforeUpdate(Common.CustomPropertyData data)
        {
            foreach (CustomPropertyStrategy s in this.Strategies)
            {
                CmsEventArgs eventArgs = new CmsEventArgs();

                s.OnBeforeUpdateCustomProperty(data, eventArgs);

                s.CheckCancelAction(MethodInfo.GetCurrentMethod().Name, eventArgs);
            }
        }

        private void OnAfterUpdate(Common.CustomPropertyData data)
        {
            foreach (CustomPropertyStrategy s in this.Strategies)
            {
                s.OnAfterUpdateCustomProperty(data, new CmsEventArgs());
            }
        }

        private void OnBeforeDelete(long propertyId, int languageId)
        {
            foreach (CustomPropertyStrategy s in this.Strategies)
            {
                CmsEventArgs eventArgs = new CmsEventArgs();

                s.OnBeforeDeleteCustomProperty(propertyId, languageId, eventArgs);

                s.CheckCancelAction(MethodInfo.GetCurrentMethod().Name, eventArgs);
            }
        }

        private void OnAfterDelete(long propertyId, int languageId)
        {
            foreach (CustomPropertyStrategy s in this.Strategies)
            {
                s.OnAfterDeleteCustomProperty(propertyId, languageId, new CmsEventArgs());
            }
        }

        #endregion

        #region Validation

        /// <summary>
        /// Checks apply to Add and Update only. The name is compared against string.Empty, and the
        /// value check throws on the first item whose value does not fit the declared type.
        /// </summary>
        private void ValidateRow(Common.EkEnumeration.EditMode editMode, Common.CustomPropertyData newRow, Common.CustomPropertyData oldRow)
        {
            if (editMode == Common.EkEnumeration.EditMode.Add || editMode == Common.EkEnumeration.EditMode.Update)
            {
                if (newRow.PropertyName == string.Empty)
                {
                    throw new Exception("Property name Cannot be empty");
                }

                // The bool result is not read here. IsValidValueType signals a bad value by
                // throwing, so reaching the end of this method means every item passed.
                IsValidValueType(newRow.Items, newRow.PropertyDataType);
            }
        }

        /// <summary>
        /// Walks the items against the declared type. Boolean, String and DateTime require that
        /// exact runtime type, so a boxed int in a DateTime property fails. Number accepts whatever
        /// EkFunctions.IsNumeric accepts. An empty list, or a type outside these four, passes
        /// without any check, and the method returns true whenever it returns at all.
        /// </summary>
        private bool IsValidValueType(List<Common.CustomPropertyItemData> valueList, Common.EkEnumeration.CustomPropertyItemDataType type)
        {
            bool isValid = true;
            //Boolean Type
            if (type == Common.EkEnumeration.CustomPropertyItemDataType.Boolean)
            {
                foreach (Common.CustomPropertyItemData cpid in valueList)
                {
                    if (!cpid.PropertyValue.GetType().Equals(typeof(Boolean)))
                    {
                       throw new Exception("Incorrect Value Type");
                    }
                }
            }
            // Number Type
            if (type == Common.EkEnumeration.CustomPropertyItemDataType.Number)
            {
                foreach (Common.CustomPropertyItemData cpid in valueList)
                {
                    // A null value is allowed only in a single-item list. [null] passes, but [5,
                    // null] throws the multi-item error when the loop reaches the null.
                    if (cpid.PropertyValue != null)
                    {
                        if (!Common.EkFunctions.IsNumeric(cpid.PropertyValue))
                        {
                            throw new Exception("Incorrect Value Type");
                        }
                    }
                    else if (valueList.Count > 1) 
                    {
                        throw new Exception("Multi-item properties cannot include null values.");
                    }
                }
            }
            // String Type
            if (type == Common.EkEnumeration.CustomPropertyItemDataType.String)
            {
                foreach (Common.CustomPropertyItemData cpid in valueList)
                {
                    if (cpid.PropertyValue != null)
                    {
                        if (!cpid.PropertyValue.GetType().Equals(typeof(string)))
                        {
                            throw new Exception("Incorrect Value Type");
                        }
                    }
                    else if (valueList.Count > 1)
                    {
                        throw new Exception("Multi-item properties cannot include null values.");
                    }
                }
            }
            // DateTime Type
            if (type == Common.EkEnumeration.CustomPropertyItemDataType.DateTime)
            {
                foreach (Common.CustomPropertyItemData cpid in valueList)
                {
                    if (cpid.PropertyValue != null)
                    {
                        if (!cpid.PropertyValue.GetType().Equals(typeof(DateTime)))
                        {
                            throw new Exception("Incorrect Value Type");
                        }
                    }
                    else if (valueList.Count > 1)
                    {
                        throw new Exception("Multi-item properties cannot include null values.");
                    }
                }
            }
            return isValid;
        }


        #endregion

        #endregion
    }
}
