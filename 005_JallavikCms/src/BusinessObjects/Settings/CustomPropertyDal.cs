/*
 * Reads custom property definitions from the cms_UserCustomPropertyListView view. GetColumnMap
 * tells the criteria object which column stands for each property key, the criteria writes the SQL
 * into a command, and each result row becomes a UserCustomPropertyData. The query returns two
 * result sets: the matching rows, then a single total count that is stored back on the criteria's
 * paging info.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.SqlClient;

using Jallavik.Cms;
using Jallavik.Cms.User;
using Jallavik.Cms.Settings;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.BusinessObjects.Settings
{
    internal class CustomPropertyDal : BaseBusinessDal
    {
        #region Constructors
        /// <summary>
        /// Private and passes null request information, so other code has to use the constructor
        /// that takes one.
        /// </summary>
        CustomPropertyDal()
            : base(null)
        {
        }

        public CustomPropertyDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion
        /// <summary>
        /// Gets a list of registered Custom Properties
        /// </summary>
        /// <param name="criteria"></param>
        public List<UserCustomPropertyData> GetList(CustomPropertyCriteria criteria)
        {
            List<UserCustomPropertyData> userCustomPropertyDataList = new List<UserCustomPropertyData>();
            Dictionary<UserCustomProperty, string> columMap = this.GetColumnMap();

            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // The command text and parameters are filled in before the connection is
                        // opened; the column map turns filter keys such as UserCustomProperty.ID
                        // into real column names such as "id".
                        criteria.PopulateCommand(command, columMap, "cms_UserCustomPropertyListView");

                        connection.Open();
                        // CloseConnection makes disposing the reader close the connection too,
                        // ahead of the outer using block.
                        using (DbDataReader reader = command.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                userCustomPropertyDataList.Add(GetUserGroupDataFromReader(reader));
                            }

                            // return the total count
                            reader.NextResult();
                            // The second result set is expected to hold one row whose first column
                            // is the total number of matching records; it is written to the
                            // criteria so the caller can read it after the call.
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch (SqlException)
            {
                // Rethrows with the original stack trace; no SqlException is actually handled
                // here.
                throw;
            }

            return userCustomPropertyDataList;
        }
        private UserCustomPropertyData GetUserGroupDataFromReader(DbDataReader reader)
        {
            // Both ID and Id end up holding the same "id" column value.
            UserCustomPropertyData userCustomPropertyData = new UserCustomPropertyData() 
            { 
                ContentLanguage = EkFunctions.ReadDbWholeNumber(reader["content_language"]),
                ID = EkFunctions.ReadDbLong(reader["id"])
            };
            userCustomPropertyData.Id = EkFunctions.ReadDbLong(reader["id"]);
            userCustomPropertyData.Name = EkFunctions.ReadDbString(reader["label"]);
            // Enum.ToObject converts the raw numeric column into the enum type; a number with no
            // named member still converts without error.
            userCustomPropertyData.PropertyDisplayValueType = (EkEnumeration.ObjectPropertyDisplayTypes)Enum.ToObject(typeof(EkEnumeration.ObjectPropertyDisplayTypes), reader["display_value_type"]);
            userCustomPropertyData.PropertyValueType = (EkEnumeration.ObjectPropertyValueTypes)Enum.ToObject(typeof(EkEnumeration.ObjectPropertyValueTypes), reader["value_type"]);
            userCustomPropertyData.Required = EkFunctions.ReadDbBool(reader["required"]);
            // 0 is passed to ReadIntegerValue as the fallback for the validation type.
            userCustomPropertyData.PropertyValidationType = EkFunctions.ReadIntegerValue(reader["validation_type"], 0);
            userCustomPropertyData.PropertyValidationMessage = EkFunctions.ReadDbString(reader["validation_msg"]);
            userCustomPropertyData.PropertyValidationJSCall = EkFunctions.ReadDbString(reader["enum_postjscall"]);
            userCustomPropertyData.PropertyValidationSelectList = EkFunctions.ReadDbString(reader["value_string"]);

            return userCustomPropertyData;
        }
        /// <summary>
        /// Built fresh on each call. The map also lists max_value and min_value, which criteria can
        /// refer to but which are not read into the returned objects.
        /// </summary>
        private Dictionary<UserCustomProperty, string> GetColumnMap()
        {
            Dictionary<UserCustomProperty, string> columnMap = new Dictionary<UserCustomProperty, string>() {
                { UserCustomProperty.DisplayValueType, "display_value_type" },
                { UserCustomProperty.ID, "id" },
                { UserCustomProperty.Label, "label" },
                { UserCustomProperty.ValueType, "value_type" },
                { UserCustomProperty.Required, "required" },
                { UserCustomProperty.ContentLanguage, "content_language" },
                { UserCustomProperty.MaxValue, "max_value" },
                { UserCustomProperty.MinValue, "min_value" },
                { UserCustomProperty.ValidationType, "validation_type" },
                { UserCustomProperty.ValidationMsg, "validation_msg" },
                { UserCustomProperty.PostJSCall, "enum_postjscall" },
                { UserCustomProperty.ValueString, "value_string" },
            };

            return columnMap;
        }
    }
}
