/*
 * Reads and writes custom property values attached to CMS objects through stored procedures on the
 * configured SQL Server connection. Each property is stored as numbered rows, one per value. The
 * read paths rebuild a property object from the row with ItemNumber 1 and attach each row's value
 * to it as an item. Column positions are resolved once per reader into instance fields that the
 * row-mapping helpers use, so the instance read methods resolve ordinals before mapping any row.
 * The static write methods number items from 1 in list order and run all inserts, plus the
 * preceding delete for Update, inside one transaction.
 */
using Jallavik.Cms.Common;
using static Jallavik.Cms.Common.EkEnumeration;
using Jallavik.Cms.Site;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;

using System.Xml.XPath;


namespace Jallavik.Cms.Core.CustomProperty
{
	internal class CustomPropertyObjectDal
	{
		#region Ordinals

		/// <summary>
		/// Column positions in the current result set. They are set by
		/// CreateOrdinalCustomPropertyObject, read by the mapping helpers, and hold 0 until that
		/// call.
		/// </summary>
		private Int32 Ordinal_PropertyId;
		private Int32 Ordinal_ObjectId;
		private Int32 Ordinal_LanguageId;
		private Int32 Ordinal_ObjectTypeId;
		private Int32 Ordinal_PropertyName;
		private Int32 Ordinal_DataType;
		private Int32 Ordinal_PropertyStyleType;
		private Int32 Ordinal_IsEditable;
		private Int32 Ordinal_IsEnabled;
		private Int32 Ordinal_PropertyValue;
        private Int32 Ordinal_ItemNumber;

		#endregion Ordinals
        #region Root
        /// <summary>
        /// Returns one object per property for the given object, language and type, each with its
        /// values as items, and fills the paging totals from a second result set. A RecordsPerPage
        /// of 0 is replaced by 50 on the caller's paging object before the row range is read.
        /// </summary>
        public List<CustomPropertyObjectData> GetList(long ObjectId, int languageId, EkEnumeration.CustomPropertyObjectType cmsObjectType, PagingInfo paging)
		{
            List<CustomPropertyObjectData> CPOList = new List<CustomPropertyObjectData>();
            List<CustomPropertyObjectItemData> CPOItemList = new List<CustomPropertyObjectItemData>();
            CustomPropertyObjectData CPO = null;
            int startRow = 0;
            int endRow = 0;
            if (paging.RecordsPerPage == 0)
            {
                paging.RecordsPerPage = 50;
            }
            startRow = paging.StartRow;
            endRow = paging.EndRow;

            using (SqlConnection connection = new SqlConnection(GetConnectionString))
            {
                using (SqlCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = "cms_CPO_SelectList";
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add("@ObjectId", SqlDbType.BigInt).Value = ObjectId;
                    cmd.Parameters.Add("@LanguageId", SqlDbType.Int).Value = languageId;
                    cmd.Parameters.Add("@ObjectTypeId", SqlDbType.SmallInt).Value = (int)cmsObjectType;
                    cmd.Parameters.Add("@StartRow", SqlDbType.Int, 4).Value = startRow;
                    cmd.Parameters.Add("@EndRow", SqlDbType.Int, 4).Value = endRow;
                    connection.Open();

                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        // With no rows the list comes back empty and the paging totals are left
                        // untouched.
                        if (dr.HasRows)
                        {
                            CreateOrdinalCustomPropertyObject(dr);
                            while (dr.Read())
                            {
                                // Rows must arrive grouped by property, with each group starting
                                // at ItemNumber 1. That row opens a new object, and every row,
                                // including the opening one, adds its value to the current object.
                                // If the first row has another number, CPO is still null and the
                                // dereference throws. For example, rows (P1,1,'a'), (P1,2,'b') and
                                // (P2,1,'c') give P1 with items a and b, and P2 with item c.
                                if (EkFunctions.ReadDbWholeNumber(dr[Ordinal_ItemNumber]) == 1)
                                {
                                    CPO = new CustomPropertyObjectData();
                                    CPO = GetCustomPropertyObjectFromReader(dr);
                                    CPOList.Add(CPO);
                                }

                                CustomPropertyObjectItemData loSubData = new CustomPropertyObjectItemData();
                                loSubData.PropertyId = CPO.PropertyId;
                                loSubData.ObjectId = CPO.ObjectId;
                                loSubData.CmsObjectType = CPO.CmsObjectType;
                                loSubData.LanguageId = CPO.LanguageId;
                                // The raw reader value is stored, so a NULL column arrives as
                                // DBNull rather than null.
                                loSubData.PropertyValue = dr[Ordinal_PropertyValue];
                                CPO.Items.Add(loSubData);
                            }
                            // Totals are read only when the first result set had rows and
                            // RecordsPerPage is positive.
                            if (paging.RecordsPerPage > 0)
                            {
                                if (dr.NextResult())
                                {
                                    dr.Read();
                                    paging.TotalRecords = EkFunctions.ReadDbWholeNumber(dr[0], 0);
                                    if (paging.TotalRecords > 0)
                                    {
                                        // Pages round up: 120 records at 50 per page give 2.4, so
                                        // 3 pages. A total of zero leaves TotalPages as it was.
                                        paging.TotalPages = Convert.ToInt32(Math.Ceiling(((double)paging.TotalRecords) / ((double)paging.RecordsPerPage)));
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return CPOList;
		}

		/// <summary>
		/// Returns one property of one object with all its values. With no rows the result is a
		/// new, empty object. If several rows carry ItemNumber 1, each such row replaces the
		/// object, and the items gathered on the earlier object are dropped.
		/// </summary>
		public CustomPropertyObjectData GetItem(long objectId, int languageId, long propertyId, CustomPropertyObjectType cmsObjectTypeId)
        {
            CustomPropertyObjectData CPO = new CustomPropertyObjectData();
            List<CustomPropertyObjectItemData> CPOItemList = new List<CustomPropertyObjectItemData>();

            using (SqlConnection connection = new SqlConnection(GetConnectionString))
            {
                using (SqlCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = "cms_CPO_SelectItem";
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add("@objectId", SqlDbType.BigInt).Value = objectId;
                    cmd.Parameters.Add("@LanguageId", SqlDbType.Int).Value = languageId;
                    cmd.Parameters.Add("@objectTypeId", SqlDbType.SmallInt).Value = (int)cmsObjectTypeId;
                    cmd.Parameters.Add("@propertyId", SqlDbType.BigInt).Value = propertyId;
                    connection.Open();

                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.HasRows)
                        {
                            CreateOrdinalCustomPropertyObject(dr);
                            while (dr.Read())
                            {
                                if (EkFunctions.ReadDbWholeNumber(dr[Ordinal_ItemNumber]) == 1)
                                {
                                    CPO = GetCustomPropertyObjectFromReader(dr);
                                }

                                CustomPropertyObjectItemData loSubData = new CustomPropertyObjectItemData();
                                loSubData.PropertyId = CPO.PropertyId;
                                loSubData.ObjectId = CPO.ObjectId;
                                loSubData.CmsObjectType = CPO.CmsObjectType;
                                loSubData.LanguageId = CPO.LanguageId;
                                loSubData.PropertyValue = dr[Ordinal_PropertyValue];
                                CPO.Items.Add(loSubData);
                            }
                        }
                    }
                }
            }
            return CPO;
        }
        /// <summary>
        /// Inserts one row per item, numbered 1, 2, 3 in list order, which is the numbering the
        /// read methods rely on to start each group. All inserts share one transaction, so if any
        /// insert throws, the transaction is disposed uncommitted and none of the rows remain. An
        /// empty Items list inserts nothing. Existing rows for the property are not removed here.
        /// </summary>
        public static void Add(CustomPropertyObjectData data)
        {
            int itemCount = 0;
            using (SqlConnection connection = new SqlConnection(GetConnectionString))
            {
                using (SqlCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = "cms_CPO_Insert";
                    cmd.CommandType = CommandType.StoredProcedure;
                    connection.Open();

                    using (SqlTransaction tran = connection.BeginTransaction())
                    {
                        cmd.Transaction = tran;

                        foreach (CustomPropertyObjectItemData item in data.Items)
                        {
                            itemCount++;
                            cmd.Parameters.Clear();
                            cmd.Parameters.Add("@PropertyId", SqlDbType.BigInt).Value = data.PropertyId;
                            cmd.Parameters.Add("@ObjectId", SqlDbType.BigInt).Value = data.ObjectId;
                            cmd.Parameters.Add("@LanguageId", SqlDbType.Int).Value = data.LanguageId;
                            cmd.Parameters.Add("@ObjectTypeId", SqlDbType.SmallInt).Value = (int)data.CmsObjectType;
                            // SqlDbType.Variant lets the one value parameter carry values of
                            // differing types.
                            cmd.Parameters.Add("@PropertyValue", SqlDbType.Variant).Value = item.PropertyValue;
                            cmd.Parameters.Add("@ItemNumber", SqlDbType.Int).Value = itemCount;
                            cmd.ExecuteNonQuery();
                        }
                        tran.Commit();
                    }
                }
            }
        }
        /// <summary>
        /// Replaces all values of a property. It deletes the stored rows for the object, language,
        /// type and property, then inserts the current items numbered from 1. Everything runs in
        /// one transaction, so a failed insert also undoes the delete.
        /// </summary>
        public static void Update(CustomPropertyObjectData data)
        {
            using (SqlConnection connection = new SqlConnection(GetConnectionString))
            {
                using (SqlCommand cmd = connection.CreateCommand())
                {

                    cmd.Parameters.Clear();
                    cmd.Parameters.Add("@PropertyId", SqlDbType.BigInt).Value = data.PropertyId;
                    cmd.Parameters.Add("@ObjectTypeId", SqlDbType.SmallInt).Value = (int)data.CmsObjectType;
                    cmd.Parameters.Add("@ObjectId", SqlDbType.BigInt).Value = data.ObjectId;
                    cmd.Parameters.Add("@ObjPropertyId", SqlDbType.NVarChar).Value = data.ObjectPropertyId;

                    connection.Open();
                    using (SqlTransaction tran = connection.BeginTransaction())
                    {
                        cmd.Transaction = tran;
                        // The delete runs on the same command and transaction before any insert,
                        // so after commit the stored values are exactly the current items.
                        cmd.CommandText = "cms_CPO_Delete";
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.Clear();
                        cmd.Parameters.Add("@objectId", SqlDbType.BigInt).Value = data.ObjectId;
                        cmd.Parameters.Add("@LanguageId", SqlDbType.Int).Value = data.LanguageId;
                        cmd.Parameters.Add("@objectTypeId", SqlDbType.SmallInt).Value = (int)data.CmsObjectType;
                        cmd.Parameters.Add("@propertyId", SqlDbType.BigInt).Value = data.PropertyId;
                        cmd.ExecuteNonQuery();

                        cmd.CommandText = "cms_CPO_Insert";
                        cmd.CommandType = CommandType.StoredProcedure;
                        int itemCount = 0;

                        foreach (CustomPropertyObjectItemData item in data.Items)
                        {
                            itemCount++;
                            cmd.Parameters.Clear();
                            cmd.Parameters.Add("@PropertyId", SqlDbType.BigInt).Value = data.PropertyId;
                            cmd.Parameters.Add("@ObjectId", SqlDbType.BigInt).Value = data.ObjectId;
                            cmd.Parameters.Add("@LanguageId", SqlDbType.Int).Value = data.LanguageId;
                            cmd.Parameters.Add("@ObjectTypeId", SqlDbType.SmallInt).Value = (int)data.CmsObjectType;
                            cmd.Parameters.Add("@PropertyValue", SqlDbType.Variant).Value = item.PropertyValue;
                            cmd.Parameters.Add("@ItemNumber", SqlDbType.Int).Value = itemCount;
                            cmd.ExecuteNonQuery();
                        }
                        tran.Commit();
                    }
                }
            }
        }
        /// <summary>
        /// Runs the same delete procedure that Update uses, as a single call with no explicit
        /// transaction.
        /// </summary>
        public static void Delete(long objectId, int languageId, CustomPropertyObjectType cmsObjectTypeId, long propertyId)
        {
            using (SqlConnection connection = new SqlConnection(GetConnectionString))
            {
                using (SqlCommand cmd = connection.CreateCommand())
                {
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add("@objectId", SqlDbType.BigInt).Value = objectId;
                    cmd.Parameters.Add("@LanguageId", SqlDbType.Int).Value = languageId;
                    cmd.Parameters.Add("@objectTypeId", SqlDbType.SmallInt).Value = (int)cmsObjectTypeId;
                    cmd.Parameters.Add("@propertyId", SqlDbType.BigInt).Value = propertyId;
                    cmd.CommandText = "cms_CPO_Delete";
                    cmd.CommandType = CommandType.StoredProcedure;
                    connection.Open();
                    cmd.ExecuteNonQuery();
                }
            }
        }
        /// <summary>
        /// Reads the "Jallavik.DbConnection" entry on every call. If that entry is absent from
        /// config, the indexer returns null and the .ConnectionString access throws.
        /// </summary>
        public static string GetConnectionString
        {
            get
            {

                string connectStr = string.Empty;

                // An empty configured value makes the property return string.Empty.
                if (!string.IsNullOrEmpty(ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"].ConnectionString))
                {
                    connectStr = ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"].ConnectionString;
                }

                return connectStr;

            }
        }

        #endregion Root
        #region Helper Methods

        /// <summary>
        /// Resolves each column name to its position in the reader's current result set. GetOrdinal
        /// throws for an absent name, so every result set mapped here must carry all eleven
        /// columns.
        /// </summary>
        private void CreateOrdinalCustomPropertyObject(SqlDataReader reader)
		{
			this.Ordinal_PropertyId = reader.GetOrdinal("PropertyId");
			this.Ordinal_ObjectId = reader.GetOrdinal("ObjectId");
			this.Ordinal_ObjectTypeId = reader.GetOrdinal("ObjectTypeId");
			this.Ordinal_LanguageId = reader.GetOrdinal("LanguageId");
			this.Ordinal_PropertyName = reader.GetOrdinal("PropertyName");
			this.Ordinal_DataType = reader.GetOrdinal("DataType");
			this.Ordinal_PropertyStyleType = reader.GetOrdinal("PropertyStyleType");
			this.Ordinal_IsEditable = reader.GetOrdinal("IsEditable");
			this.Ordinal_IsEnabled = reader.GetOrdinal("IsEnabled");
			this.Ordinal_PropertyValue = reader.GetOrdinal("PropertyValue");
            this.Ordinal_ItemNumber = reader.GetOrdinal("ItemNumber");
		}

		/// <summary>
		/// Maps the current row's property-level columns into a new object. The value column is not
		/// read here, so callers add the values as items themselves.
		/// </summary>
		private CustomPropertyObjectData GetCustomPropertyObjectFromReader(SqlDataReader reader)
		{
			return new CustomPropertyObjectData()
			{
				ObjectId = EkFunctions.ReadDbLongNumber(reader[this.Ordinal_ObjectId]),
				PropertyId = EkFunctions.ReadDbLongNumber(reader[this.Ordinal_PropertyId]),
				CmsObjectType = (EkEnumeration.CustomPropertyObjectType)EkFunctions.ReadDbWholeNumber(reader[this.Ordinal_ObjectTypeId]),
				PropertyName = EkFunctions.ReadDbString(reader[this.Ordinal_PropertyName]),
				LanguageId = EkFunctions.ReadDbWholeNumber(reader[this.Ordinal_LanguageId]),
				PropertyDataType = (EkEnumeration.CustomPropertyItemDataType)EkFunctions.ReadDbWholeNumber(reader[this.Ordinal_DataType]),
				PropertyStyleType = (EkEnumeration.CustomPropertyStyleType)EkFunctions.ReadDbWholeNumber(reader[this.Ordinal_PropertyStyleType]),
				IsEditable = EkFunctions.ReadDbBool(reader[this.Ordinal_IsEditable]),
				IsEnabled = EkFunctions.ReadDbBool(reader[this.Ordinal_IsEnabled])				
			};
		}

		/// <summary>
		/// Maps the current row into a single value item, reading the value through ReadDbString
		/// instead of keeping the raw reader value.
		/// </summary>
		private CustomPropertyObjectItemData GetCustomPropertyObjectItemFromReader(SqlDataReader reader)
		{
			return new CustomPropertyObjectItemData(string.Empty)
			{
				ObjectId = EkFunctions.ReadDbLongNumber(reader[this.Ordinal_ObjectId]),
				PropertyId = EkFunctions.ReadDbLongNumber(reader[this.Ordinal_PropertyId]),
				CmsObjectType = (EkEnumeration.CustomPropertyObjectType)EkFunctions.ReadDbWholeNumber(reader[this.Ordinal_ObjectTypeId]),
				LanguageId = EkFunctions.ReadDbWholeNumber(reader[this.Ordinal_LanguageId]),
				PropertyValue = EkFunctions.ReadDbString(reader[this.Ordinal_PropertyValue])				
			};
		}


		#endregion Helper Methods
    }
}
