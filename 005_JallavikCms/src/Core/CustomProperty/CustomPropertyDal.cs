/*
 * Reads and writes custom property definitions, and the value lists that belong to them, through
 * SQL Server stored procedures, opening a new connection from the configured connection string on
 * each call. Read methods expect property rows in the first result set, value rows in the second,
 * and, for paged lists, a total count in the third. Before rows are mapped, the column ordinals of
 * each result set are looked up by name and stored in instance fields. So a CreateOrdinal method
 * must run on a result set before the matching FromReader mapper is used on it. Add, AddLanguage
 * and Update write the property row first and then its values through AddValue, all inside one
 * transaction.
 */
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Core.CustomProperty.DataIO
{
    using System = global::System;
    /// <summary>
    /// Instances keep the column ordinals of the result set being read, so one instance serves one
    /// read at a time. Add, AddLanguage, AddValue, Update, Delete and GetConnectionString are
    /// static and touch none of that state.
    /// </summary>
    internal class CustomPropertyDal
    {
        /// <summary>
        /// Both CreateOrdinal methods reassign the PropertyId and LanguageId ordinals, because
        /// those columns can sit at different positions in the property set and the value set.
        /// </summary>
        private int Ordinal_PropertyId;
        private int Ordinal_ObjectTypeId;
        private int Ordinal_LanguageId;
        private int Ordinal_PropertyName;
        private int Ordinal_DataType;
        private int Ordinal_PropertyStyleType;
        private int Ordinal_IsEditable;
        private int Ordinal_IsEnabled;
        /// <summary>
        /// These two ordinals are set only from the value result set and are read only by
        /// GetCustomPropertyValueFromReader.
        /// </summary>
        private int Ordinal_PropertyValue;
        private int Ordinal_IsDefault;

        /// <summary>
        /// Returns properties of one object type in one language, each with its values attached.
        /// When paging is requested, it also writes the total row count back into
        /// paging.TotalRecords.
        /// </summary>
        public List<CustomPropertyData> GetList(EkEnumeration.CustomPropertyObjectType cmsObjectType, int languageId, Jallavik.Cms.PagingInfo paging)
        {
            var results = new List<CustomPropertyData>();
            var itemResults = new List<CustomPropertyItemData>();
            // The row window sent to the procedure comes from paging. For example, StartRow 11 and
            // EndRow 20 with RecordsPerPage 10 ask for rows 11 to 20.
            int lower = 0;
            int upper = 0;

            lower = paging.StartRow;
            upper = paging.EndRow;
            // A page size of zero means no paging. The window then becomes rows 1 to 10000,
            // whatever StartRow and EndRow hold, and no total count is read.
            if (paging.RecordsPerPage == 0)
            {
                lower = 1;
                upper = 10000;
            }

            // Each call opens and disposes its own connection, so nothing is held between calls.
            using (SqlConnection sqlConnection = new SqlConnection(GetConnectionString))
            {
                using (SqlCommand cmd = sqlConnection.CreateCommand())
                {
                    cmd.CommandText = "cms_CP_Select";
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.Parameters.Clear();
                    // The enum value is sent as its integer.
                    cmd.Parameters.Add("@ObjectTypeId", SqlDbType.SmallInt).Value = (int)cmsObjectType;
                    cmd.Parameters.Add("@LanguageId", SqlDbType.Int).Value = languageId;
                    cmd.Parameters.Add("@StartRow", System.Data.SqlDbType.Int, 4).Value = lower;
                    cmd.Parameters.Add("@EndRow", System.Data.SqlDbType.Int, 4).Value = upper;

                    sqlConnection.Open();
                    using (SqlDataReader dataReader = cmd.ExecuteReader())
                    {
                        // Ordinals are taken only when the first set has rows. With no rows,
                        // results stays empty and the loop below does nothing.
                        if (dataReader.HasRows)
                        {
                            CreateOrdinalCustomProperty(dataReader);
                            while (dataReader.Read())
                            {
                                results.Add(GetCustomPropertyFromReader(dataReader));
                            }
                        }

                        // Moves to the value rows. Resetting the ordinals here overwrites the
                        // PropertyId and LanguageId positions, which is safe only because every
                        // property row has already been read.
                        if (dataReader.NextResult())
                        {
                            CreateOrdinalCustomPropertyValue(dataReader);
                            while (dataReader.Read())
                            {
                                itemResults.Add(GetCustomPropertyValueFromReader(dataReader));
                            }
                        }

                        // Attaches value rows to properties by matching PropertyId, and keeps the
                        // reader's order. For example, properties 5 and 7 with value rows for 5, 7
                        // and 5 give property 5 two items and property 7 one. Value rows whose
                        // PropertyId matches no property are dropped.
                        foreach (var item in results)
                        {
                            var items = from p in itemResults
                                        where p.PropertyId == item.PropertyId
                                        select p;
                            // Replaces whatever Items held with a new list.
                            item.Items = items.ToList();
                        }

                        // The third result set holds the total count. Because of the &&
                        // short-circuit, NextResult is not even called when RecordsPerPage is
                        // zero.
                        if (paging.RecordsPerPage > 0 && dataReader.NextResult())
                        {
                            // Only the first column of the first row is used. The return value of
                            // Read is not checked.
                            dataReader.Read();
                            var totalRecords = EkFunctions.ReadDbWholeNumber(dataReader[0]);
                            paging.TotalRecords = totalRecords;
                        }
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Works like the object-type overload, but runs cms_CP_SelectAll with no object type
        /// filter. So it returns properties of all object types in the given language, with the
        /// same paging and value-attaching steps.
        /// </summary>
        public List<CustomPropertyData> GetList(int languageId, Jallavik.Cms.PagingInfo paging)
        {

            var results = new List<CustomPropertyData>();
            var itemResults = new List<CustomPropertyItemData>();
            int lower = 0;
            int upper = 0;

            lower = paging.StartRow;
            upper = paging.EndRow;
            // Zero page size means rows 1 to 10000 and no total count, as in the other overload.
            if (paging.RecordsPerPage == 0)
            {
                lower = 1;
                upper = 10000;
            }

            using (SqlConnection sqlConnection = new SqlConnection(GetConnectionString))
            {
                using (SqlCommand cmd = sqlConnection.CreateCommand())
                {

                    cmd.CommandText = "cms_CP_SelectAll";
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add("@LanguageId", System.Data.SqlDbType.Int).Value = languageId;
                    cmd.Parameters.Add("@StartRow", System.Data.SqlDbType.Int, 4).Value = lower;
                    cmd.Parameters.Add("@EndRow", System.Data.SqlDbType.Int, 4).Value = upper;

                    sqlConnection.Open();
                    using (SqlDataReader dataReader = cmd.ExecuteReader())
                    {
                        if (dataReader.HasRows)
                        {
                            CreateOrdinalCustomProperty(dataReader);
                            while (dataReader.Read())
                            {
                                results.Add(GetCustomPropertyFromReader(dataReader));
                            }
                        }

                        // The value set's ordinals replace the shared PropertyId and LanguageId
                        // positions once all property rows are read.
                        if (dataReader.NextResult())
                        {
                            CreateOrdinalCustomPropertyValue(dataReader);
                            while (dataReader.Read())
                            {
                                itemResults.Add(GetCustomPropertyValueFromReader(dataReader));
                            }
                        }

                        // Matches each value row to its property by PropertyId, as in the other
                        // overload.
                        foreach (var item in results)
                        {
                            var items = from p in itemResults
                                        where p.PropertyId == item.PropertyId
                                        select p;
                            item.Items = items.ToList();
                        }

                        // The total count is read only when paging was requested and a third set
                        // exists.
                        if (paging.RecordsPerPage > 0 && dataReader.NextResult())
                        {
                            dataReader.Read();
                            var totalRecords = EkFunctions.ReadDbWholeNumber(dataReader[0]);
                            paging.TotalRecords = totalRecords;
                        }
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Runs the same procedure as GetListNonTranslated but reads only its second result set.
        /// Columns are read by position: id, name, then local name.
        /// </summary>
        public List<Jallavik.Cms.LanguageData> GetListTranslated(long propertyId)
        {
            var UsedLanguages = new List<Jallavik.Cms.LanguageData>();

            using (SqlConnection sqlConnection = new SqlConnection(GetConnectionString))
            {
                using (SqlCommand cmd = sqlConnection.CreateCommand())
                {
                    cmd.CommandText = "cms_CP_SelectListTranslate";
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add("@PropertyId", System.Data.SqlDbType.BigInt).Value = propertyId;

                    sqlConnection.Open();
                    using (SqlDataReader Dr = cmd.ExecuteReader())
                    {
                        //skip to the translated data.
                        if (Dr.NextResult())
                        {
                            while (Dr.Read())
                            {
                                Jallavik.Cms.LanguageData LanguageData = new Jallavik.Cms.LanguageData();
                                LanguageData.Id = EkFunctions.ReadDbWholeNumber(Dr[0]);
                                LanguageData.Name = EkFunctions.ReadDbString(Dr[1]);
                                LanguageData.LocalName = EkFunctions.ReadDbString(Dr[2]);
                                UsedLanguages.Add(LanguageData);
                            }
                        }
                    }
                }
            }
            return UsedLanguages;
        }

        /// <summary>
        /// Reads only the first result set of cms_CP_SelectListTranslate, with columns by position
        /// as in GetListTranslated. Getting both lists therefore runs the procedure twice.
        /// </summary>
        public List<Jallavik.Cms.LanguageData> GetListNonTranslated(long propertyId)
        {
            var UsedLanguages = new List<Jallavik.Cms.LanguageData>();

            using (SqlConnection sqlConnection = new SqlConnection(GetConnectionString))
            {
                using (SqlCommand cmd = sqlConnection.CreateCommand())
                {
                    cmd.CommandText = "cms_CP_SelectListTranslate";
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add("@PropertyId", System.Data.SqlDbType.BigInt).Value = propertyId;

                    sqlConnection.Open();
                    using (SqlDataReader Dr = cmd.ExecuteReader())
                    {
                        while (Dr.Read())
                        {
                            Jallavik.Cms.LanguageData LanguageData = new Jallavik.Cms.LanguageData();
                            LanguageData.Id = EkFunctions.ReadDbWholeNumber(Dr[0]);
                            LanguageData.Name = EkFunctions.ReadDbString(Dr[1]);
                            LanguageData.LocalName = EkFunctions.ReadDbString(Dr[2]);
                            UsedLanguages.Add(LanguageData);
                        }
                    }
                }
            }
            return UsedLanguages;
        }

        /// <summary>
        /// Loads one property by id and language. If the first set has several rows, the last one
        /// wins. If it has none, a new CustomPropertyData with default values is returned.
        /// </summary>
        public Jallavik.Cms.Common.CustomPropertyData GetItem(long propertyId, int languageId)
        {
            var result = new Jallavik.Cms.Common.CustomPropertyData();
            var itemResults = new List<CustomPropertyItemData>();
            using (SqlConnection sqlConnection = new SqlConnection(GetConnectionString))
            {
                using (SqlCommand cmd = sqlConnection.CreateCommand())
                {

                    cmd.CommandText = "cms_CP_SelectItem";
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add("@PropertyId", System.Data.SqlDbType.BigInt).Value = propertyId;
                    cmd.Parameters.Add("@LanguageId", System.Data.SqlDbType.Int).Value = languageId;

                    sqlConnection.Open();
                    using (SqlDataReader dataReader = cmd.ExecuteReader())
                    {
                        // The property ordinals are set only when a property row exists to map.
                        if (dataReader.HasRows)
                        {
                            CreateOrdinalCustomProperty(dataReader);
                            while (dataReader.Read())
                            {
                                result = GetCustomPropertyFromReader(dataReader);
                            }
                        }

                        // Every row of the second set is added to Items. The rows are not filtered
                        // by PropertyId here.
                        if (dataReader.NextResult())
                        {
                            // The HasRows check skips the ordinal lookup and the loop when the
                            // property has no values.
                            if (dataReader.HasRows)
                            {
                                CreateOrdinalCustomPropertyValue(dataReader);
                                while (dataReader.Read())
                                {
                                    result.Items.Add(GetCustomPropertyValueFromReader(dataReader));
                                }
                            }
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Looks up a property by name, language and object type instead of by id. Row handling is
        /// the same as in the id overload: the last property row wins, and all value rows go into
        /// Items.
        /// </summary>
        public Jallavik.Cms.Common.CustomPropertyData GetItem(string propertyName, int languageId, EkEnumeration.CustomPropertyObjectType objectType)
        {
            var result = new Jallavik.Cms.Common.CustomPropertyData();
            var itemResults = new List<CustomPropertyItemData>();
            using (SqlConnection sqlConnection = new SqlConnection(GetConnectionString))
            {
                using (SqlCommand cmd = sqlConnection.CreateCommand())
                {
                    cmd.CommandText = "cms_CP_SelectItemName";
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add("@PropertyName", System.Data.SqlDbType.NVarChar).Value = propertyName;
                    cmd.Parameters.Add("@LanguageId", System.Data.SqlDbType.Int).Value = languageId;
                    cmd.Parameters.Add("@ObjectTypeId", System.Data.SqlDbType.Int).Value = (int)objectType;

                    sqlConnection.Open();
                    using (SqlDataReader dataReader = cmd.ExecuteReader())
                    {
                        if (dataReader.HasRows)
                        {
                            CreateOrdinalCustomProperty(dataReader);
                            while (dataReader.Read())
                            {
                                result = GetCustomPropertyFromReader(dataReader);
                            }
                        }

                        // Value rows go straight into result.Items without matching by PropertyId.
                        if (dataReader.NextResult())
                        {
                            if (dataReader.HasRows)
                            {
                                CreateOrdinalCustomPropertyValue(dataReader);
                                while (dataReader.Read())
                                {
                                    result.Items.Add(GetCustomPropertyValueFromReader(dataReader));
                                }
                            }
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Inserts a new property and its values. The new PropertyId is written back into data, so
        /// the caller holds the generated id afterwards.
        /// </summary>
        public static void Add(Jallavik.Cms.Common.CustomPropertyData data)
        {
            using (SqlConnection sqlConnection = new SqlConnection(GetConnectionString))
            {
                using (SqlCommand Comm = sqlConnection.CreateCommand())
                {
                    Comm.CommandText = "cms_CP_Insert";
                    Comm.CommandType = System.Data.CommandType.StoredProcedure;
                    Comm.Parameters.Clear();
                    Comm.Parameters.Add("@ObjectTypeId", System.Data.SqlDbType.SmallInt).Value = (int)data.CmsObjectType;
                    Comm.Parameters.Add("@LanguageId", System.Data.SqlDbType.Int).Value = data.LanguageId;
                    Comm.Parameters.Add("@propertyName", System.Data.SqlDbType.NVarChar).Value = data.PropertyName;
                    Comm.Parameters.Add("@DataType", System.Data.SqlDbType.SmallInt).Value = (int)data.PropertyDataType;
                    // Output-only parameter, so the procedure supplies the id.
                    Comm.Parameters.Add("@PropertyId", System.Data.SqlDbType.BigInt).Direction = System.Data.ParameterDirection.Output;
                    Comm.Parameters.Add("@PropertyStyleType", System.Data.SqlDbType.TinyInt).Value = (int)data.PropertyStyleType;
                    Comm.Parameters.Add("@IsEditable", System.Data.SqlDbType.Bit).Value = data.IsEditable;
                    Comm.Parameters.Add("@IsEnabled", System.Data.SqlDbType.Bit).Value = data.IsEnabled;

                    sqlConnection.Open();
                    // If anything throws before Commit, the transaction stays uncommitted, and
                    // disposing the connection rolls it back. The property row and its values are
                    // therefore stored together or not at all.
                    SqlTransaction Transaction = sqlConnection.BeginTransaction();
                    Comm.Transaction = Transaction;
                    Comm.ExecuteNonQuery();
                    // The output value is read after execution and cast straight to long. A DBNull
                    // output would make this cast throw.
                    data.PropertyId = (long)Comm.Parameters["@PropertyId"].Value;
                    // Values are written with the new id on the same transaction.
                    AddValue(data.Items, data.PropertyId, data.LanguageId, Transaction);
                    Transaction.Commit();
                }
            }
        }

        /// <summary>
        /// Adds a row for another language to an existing property. data.PropertyId is sent as
        /// input instead of being generated, and that language's values are then written in the
        /// same transaction.
        /// </summary>
        public static void AddLanguage(Jallavik.Cms.Common.CustomPropertyData data)
        {
            using (SqlConnection sqlConnection = new SqlConnection(GetConnectionString))
            {
                using (SqlCommand Comm = sqlConnection.CreateCommand())
                {
                    Comm.CommandText = "cms_CP_LanguageInsert";
                    Comm.CommandType = System.Data.CommandType.StoredProcedure;
                    Comm.Parameters.Clear();
                    Comm.Parameters.Add("@ObjectTypeId", System.Data.SqlDbType.Int).Value = (int)data.CmsObjectType;
                    Comm.Parameters.Add("@LanguageId", System.Data.SqlDbType.Int).Value = data.LanguageId;
                    Comm.Parameters.Add("@propertyName", System.Data.SqlDbType.NVarChar).Value = data.PropertyName;
                    Comm.Parameters.Add("@DataType", System.Data.SqlDbType.SmallInt).Value = (int)data.PropertyDataType;
                    Comm.Parameters.Add("@PropertyId", System.Data.SqlDbType.BigInt).Value = data.PropertyId;
                    Comm.Parameters.Add("@PropertyStyleType", System.Data.SqlDbType.TinyInt).Value = (int)data.PropertyStyleType;
                    Comm.Parameters.Add("@IsEditable", System.Data.SqlDbType.Bit).Value = data.IsEditable;
                    Comm.Parameters.Add("@IsEnabled", System.Data.SqlDbType.Bit).Value = data.IsEnabled;

                    sqlConnection.Open();
                    SqlTransaction Transaction = sqlConnection.BeginTransaction();
                    Comm.Transaction = Transaction;
                    Comm.ExecuteNonQuery();
                    AddValue(data.Items, data.PropertyId, data.LanguageId, Transaction);
                    Transaction.Commit();
                }
            }
        }

        /// <summary>
        /// Writes one cms_CP_InsertValue call per item, in list order, on the caller's transaction.
        /// An empty list writes nothing and leaves the commit to the caller.
        /// </summary>
        private static void AddValue(List<CustomPropertyItemData> listData, long propertyId, long LanguageId, SqlTransaction sqlTransaction)
        {
            int sortOrder = 0;
            // The command is built on the transaction's connection and enlisted in the
            // transaction. SqlCommand refuses to run on a connection with a pending local
            // transaction unless its Transaction is set.
            using (SqlCommand Comm = sqlTransaction.Connection.CreateCommand())
            {
                Comm.Transaction = sqlTransaction;
                Comm.CommandText = "cms_CP_InsertValue";
                Comm.CommandType = System.Data.CommandType.StoredProcedure;
                foreach (Jallavik.Cms.Common.CustomPropertyItemData data in listData)
                {
                    //Save in same order as in the list.
                    sortOrder++;
                    // The command is reused, so the previous item's parameters are cleared before
                    // new ones are added.
                    Comm.Parameters.Clear();
                    Comm.Parameters.Add("@PropertyId", System.Data.SqlDbType.BigInt).Value = propertyId;
                    Comm.Parameters.Add("@LanguageId", System.Data.SqlDbType.Int).Value = LanguageId;
                    // A null value is sent as DBNull, and other values go in as sql_variant.
                    Comm.Parameters.Add("@PropertyValue", System.Data.SqlDbType.Variant).Value = (data.PropertyValue == null) ? System.DBNull.Value : data.PropertyValue;
                    Comm.Parameters.Add("@IsDefault", System.Data.SqlDbType.Bit).Value = data.IsDefault;
                    Comm.Parameters.Add("@SortOrder", System.Data.SqlDbType.Int).Value = sortOrder;
                    Comm.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Updates the property row, then replaces this language's values by deleting them all and
        /// re-inserting data.Items, all in one transaction. Values in the database that are missing
        /// from Items are removed.
        /// </summary>
        public static void Update(Jallavik.Cms.Common.CustomPropertyData data)
        {
            using (SqlConnection sqlConnection = new SqlConnection(GetConnectionString))
            {
                using (SqlCommand Comm = sqlConnection.CreateCommand())
                {
                    // Parameters can be added before CommandText is set, because they are sent
                    // only when the command runs.
                    Comm.Parameters.Clear();
                    Comm.Parameters.Add("@PropertyId", System.Data.SqlDbType.BigInt).Value = data.PropertyId;
                    Comm.Parameters.Add("@ObjectTypeId", System.Data.SqlDbType.Int).Value = (int)data.CmsObjectType;
                    Comm.Parameters.Add("@LanguageId", System.Data.SqlDbType.Int).Value = data.LanguageId;
                    Comm.Parameters.Add("@propertyName", System.Data.SqlDbType.NVarChar).Value = data.PropertyName;
                    Comm.Parameters.Add("@DataType", System.Data.SqlDbType.SmallInt).Value = (int)data.PropertyDataType;
                    Comm.Parameters.Add("@PropertyStyleType", System.Data.SqlDbType.TinyInt).Value = (int)data.PropertyStyleType;
                    Comm.Parameters.Add("@IsEditable", System.Data.SqlDbType.Bit).Value = data.IsEditable;
                    Comm.Parameters.Add("@IsEnabled", System.Data.SqlDbType.Bit).Value = data.IsEnabled;
                    Comm.CommandText = "cms_CP_Update";
                    Comm.CommandType = System.Data.CommandType.StoredProcedure;

                    sqlConnection.Open();

                    // Disposing the transaction without Commit rolls it back, so a failure in any
                    // step undoes the update and the value deletion.
                    using (SqlTransaction transaction = sqlConnection.BeginTransaction())
                    {

                        Comm.Transaction = transaction;
                        Comm.ExecuteNonQuery();
                        // The same command is reused for the delete, so its parameters are cleared
                        // first.
                        Comm.CommandText = "cms_CP_DeleteValue";
                        Comm.CommandType = System.Data.CommandType.StoredProcedure;
                        Comm.Parameters.Clear();
                        Comm.Parameters.Add("@PropertyId", System.Data.SqlDbType.BigInt).Value = data.PropertyId;
                        Comm.Parameters.Add("@LanguageId", System.Data.SqlDbType.Int).Value = data.LanguageId;
                        Comm.ExecuteNonQuery();

                        // Re-inserted values get new sort orders from 1, following the current
                        // list order.
                        AddValue(data.Items, data.PropertyId, data.LanguageId, transaction);

                        transaction.Commit();
                    }
                }
            }
        }

        /// <summary>
        /// Removes a property in one language with a single call. No transaction is opened.
        /// </summary>
        public static void Delete(long propertyId, long languageId)
        {
            using (SqlConnection sqlConnection = new SqlConnection(GetConnectionString))
            {
                using (SqlCommand Comm = sqlConnection.CreateCommand())
                {
                    Comm.Parameters.Clear();
                    Comm.Parameters.Add("@PropertyId", System.Data.SqlDbType.BigInt).Value = propertyId;
                    Comm.Parameters.Add("@LanguageId", System.Data.SqlDbType.Int).Value = languageId;
                    Comm.CommandText = "cms_CP_Delete";
                    Comm.CommandType = System.Data.CommandType.StoredProcedure;

                    sqlConnection.Open();

                    Comm.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Reads the connection string from configuration on every access. Nothing is cached.
        /// </summary>
        public static string GetConnectionString
        {
            get
            {
                string strConnection = string.Empty; ;
                // If the named entry is missing, the indexer returns null and this line throws a
                // NullReferenceException. If the value is empty, an empty string is returned, and
                // the SqlConnection built from it fails when opened.
                if (!string.IsNullOrEmpty(ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"].ConnectionString))
                {
                    strConnection = ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"].ConnectionString;
                }
                return strConnection;
            }
        }

        /// <summary>
        /// Maps the current row with the ordinals from CreateOrdinalCustomProperty. Integer columns
        /// are cast to enums without a range check, and Items is not set here.
        /// </summary>
        private Jallavik.Cms.Common.CustomPropertyData GetCustomPropertyFromReader(SqlDataReader reader)
        {
            return new Jallavik.Cms.Common.CustomPropertyData()
            {
                PropertyId = EkFunctions.ReadDbLongNumber(reader[Ordinal_PropertyId]),
                CmsObjectType = (EkEnumeration.CustomPropertyObjectType)EkFunctions.ReadDbWholeNumber(reader[Ordinal_ObjectTypeId]),
                PropertyName = EkFunctions.ReadDbString(reader[Ordinal_PropertyName]),
                LanguageId = EkFunctions.ReadDbWholeNumber(reader[Ordinal_LanguageId]),
                PropertyDataType = (EkEnumeration.CustomPropertyItemDataType)EkFunctions.ReadDbWholeNumber(reader[Ordinal_DataType]),
                PropertyStyleType = (EkEnumeration.CustomPropertyStyleType)EkFunctions.ReadDbWholeNumber(reader[Ordinal_PropertyStyleType]),
                IsEditable = EkFunctions.ReadDbBool(reader[Ordinal_IsEditable]),
                IsEnabled = EkFunctions.ReadDbBool(reader[Ordinal_IsEnabled])
            };
        }

        /// <summary>
        /// Maps the current value row with the ordinals from CreateOrdinalCustomPropertyValue. The
        /// initializer sets PropertyId, LanguageId, PropertyValue and IsDefault from the row.
        /// </summary>
        private Jallavik.Cms.Common.CustomPropertyItemData GetCustomPropertyValueFromReader(SqlDataReader reader)
        {
            return new Jallavik.Cms.Common.CustomPropertyItemData(string.Empty, false)
            {
                PropertyId = EkFunctions.ReadDbLongNumber(reader[Ordinal_PropertyId]),
                LanguageId = EkFunctions.ReadDbWholeNumber(reader[Ordinal_LanguageId]),
                PropertyValue = (object)EkFunctions.ReadDbVariant(reader[Ordinal_PropertyValue]),
                IsDefault = EkFunctions.ReadDbBool(reader[Ordinal_IsDefault])
            };
        }

        /// <summary>
        /// Columns are found by name once per result set, so the procedure may change its column
        /// order. A missing column makes GetOrdinal throw IndexOutOfRangeException.
        /// </summary>
        private void CreateOrdinalCustomProperty(SqlDataReader reader)
        {
            Ordinal_PropertyId = (int)reader.GetOrdinal("PropertyId");
            Ordinal_ObjectTypeId = (int)reader.GetOrdinal("ObjectTypeId");
            Ordinal_LanguageId = (int)reader.GetOrdinal("LanguageId");
            Ordinal_PropertyName = (int)reader.GetOrdinal("PropertyName");
            Ordinal_DataType = (int)reader.GetOrdinal("DataType");
            Ordinal_PropertyStyleType = (int)reader.GetOrdinal("PropertyStyleType");
            Ordinal_IsEditable = (int)reader.GetOrdinal("IsEditable");
            Ordinal_IsEnabled = (int)reader.GetOrdinal("IsEnabled");
        }

        /// <summary>
        /// Must run after the property rows are read, because it overwrites the shared PropertyId
        /// and LanguageId ordinals.
        /// </summary>
        private void CreateOrdinalCustomPropertyValue(SqlDataReader reader)
        {
            Ordinal_PropertyId = (int)reader.GetOrdinal("PropertyId");
            Ordinal_LanguageId = (int)reader.GetOrdinal("LanguageId");
            Ordinal_PropertyValue = (int)reader.GetOrdinal("PropertyValue");
            Ordinal_IsDefault = (int)reader.GetOrdinal("IsDefault");
        }
    }
}
