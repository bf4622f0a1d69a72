using Jallavik.Cms.Common;
using Jallavik.Cms.Exceptions;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

namespace Jallavik.Cms.Commerce.Data
{
	/// <summary>
	/// Data access layer class for product type operations.
	/// </summary>
	public class ProductTypeDal : CommerceDal
	{
		#region Constructor

		/// <summary>
		/// Creates an instance of the <see cref="ProductTypeDal" /> class.
		/// </summary>
		/// <param name="requestInformation">Object containing CMS request information</param>
		public ProductTypeDal(EkRequestInformation requestInformation)
			: base(requestInformation)
		{
		}

		#endregion

		#region Public - product type methods

		/// <summary>
		/// Determines whether the specified product type is linked to a product.
		/// </summary>
		/// <param name="productTypeId">ID of the product type.</param>
		/// <returns>True if the product type is linked to a product; otherwise false.</returns>
		public bool IsProductTypeUsed(long productTypeId)
		{

			// A disabled commerce feature reports every type as unused.
			if (false == this.IsCommerceEnabled())
			{
				return (false);
			}

			bool isProductTypeUsed = false;
			try
			{
				using (DbConnection conn = this.GetInitializedDBConnection())
				using (Command = GetInitializedDBCommand(conn))
				{
					// A row whose content_type is 3333 and whose xml_config_id points at this type
					// counts as a use. TOP 1 stops at the first match. ReadDbLong turns no row
					// into 0, which gives false.
					Command.CommandText = "SELECT TOP 1 content_id FROM CONTENT WHERE content_type = 3333 AND xml_config_id = @productTypeId";
					Command.CommandType = CommandType.Text;
					Command.Parameters.Add(InParameter("productTypeId", productTypeId, DbType.Int64, 8));

					conn.Open();
					isProductTypeUsed = (EkFunctions.ReadDbLong(Command.ExecuteScalar(), 0L) > 0);
				}
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				throw;
			}

			return (isProductTypeUsed);

		}

		/// <summary>
		/// Gets the list of product types associated with a catalog.
		/// </summary>
		/// <param name="folderId">The ID of the catalog.</param>
		/// <returns>The product types associated with the catalog.</returns>
		public List<ProductTypeData> GetProductTypeListForFolder(long folderId)
		{
			if (!this.IsCommerceEnabled())
			{
				return new List<ProductTypeData>();
			}
			List<ProductTypeData> PTypes = new List<ProductTypeData>();
			try
			{
				using (DbConnection conn = this.GetInitializedDBConnection())
				using (Command = GetInitializedDBCommand(conn))
				{
					Command.CommandText = Proc_ProductType_GetForCatalog;
					Command.CommandType = CommandType.StoredProcedure;
					Command.Parameters.Add(InParameter("catalogId", folderId, DbType.Int64, 8));

					conn.Open();
					// CloseConnection closes the connection when the reader is disposed, and the
					// using block disposes it as well.
					using (DbDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
					{
						while (reader.Read())
							PTypes.Add(GetProductTypeFromReader(reader, true, false));
					}
				}
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				throw;
			}
			return PTypes;
		}

		/// <summary>
		/// Retrieves a list of product type collections.
		/// </summary>
		/// <param name="criteria">Gets a list of product types for a catalog</param>
		/// <returns>A list of product type collections</returns>
		public List<ProductTypeData> GetProductTypeList(Criteria<ProductTypeProperty> criteria)
		{
			if (!this.IsCommerceEnabled())
			{
				return new List<ProductTypeData>();
			}
			List<ProductTypeData> productTypes = new List<ProductTypeData>();

			// Get cms property to sql column mapping
			Dictionary<ProductTypeProperty, string> columnMap = GetProductTypeColumnMap();

			// Always add filter for config type (other kinds of collections can exist in xml_configuration_tbl)
			CriteriaFilter<ProductTypeProperty> filter = criteria.FindFieldFilter(ProductTypeProperty.ConfigurationType);
			// Any config-type filter the caller sets is forced to the commerce product type. The
			// shared table also holds other kinds of collections, which must never appear in this
			// list.
			if (filter == null)
			{
				criteria.AddFilter(ProductTypeProperty.ConfigurationType, CriteriaFilterOperator.EqualTo, (int)EkEnumeration.XmlConfigType.CommerceProductType);
			}
			else
			{
				// Make sure we're filtering on the right type
				filter.Operator = CriteriaFilterOperator.EqualTo;
				filter.Value = (int)EkEnumeration.XmlConfigType.CommerceProductType;
			}

			// Connect to sql and execute sproc using criteria as param
			try
			{
				// The connection is also stored in the shared Connection property. That makes this
				// instance unsuitable for concurrent calls.
				using (DbConnection conn = Connection = this.GetInitializedDBConnection())
				using (DbCommand cmd = GetInitializedDBCommand(conn))
				{
					// Generate sql parameters from criteria
					criteria.PopulateCommand(cmd, columnMap, Tbl_xml_collection_tbl);

					// Open connection execute and retrieve the data
					conn.Open();
					using (DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
					{
						while (reader.Read())
						{
							productTypes.Add(GetProductTypeFromReader(reader));
						}

						// The criteria query returns a second result set holding the total row
						// count, used for paging. If that set is missing, GetInt32 throws.
						reader.NextResult();
						reader.Read();
						criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
					}
				}
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				throw;
			}
			return productTypes;
		}

		/// <summary>
		/// Retrieves a product type collection.
		/// </summary>
		/// <param name="productTypeId">The unique ID of the product type collection.</param>
		/// <param name="withAttributes">Sets whether to also retrieve the attributes of the product type.</param>
		/// <returns>The product type collection</returns>
		public ProductTypeData GetProductType(long productTypeId, bool withAttributes)
		{
			ProductTypeData productType = new ProductTypeData();
			if (!this.IsCommerceEnabled())
			{
				// When commerce is off, an empty ProductTypeData is returned, never null.
				return (productType);
			}
			try
			{
				using (DbConnection conn = this.GetInitializedDBConnection())
				using (Command = GetInitializedDBCommand(conn))
				{
					Command.CommandText = Proc_getProductType;
					Command.CommandType = CommandType.StoredProcedure;
					Command.Parameters.Add(InParameter("pid", productTypeId, DbType.Int64, 8));
					Command.Parameters.Add(InParameter("withattr", (withAttributes ? 1 : 0), DbType.Int32, 4));

					conn.Open();
					using (DbDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
					{
						if (!withAttributes)
						{
							if (reader.Read())
								productType = GetProductTypeFromReader(reader, false, true);
						}
						else
						{
							if (reader.Read())
							{
								productType = GetProductTypeFromReader(reader, false, true);

								// When attributes are asked for, the procedure returns them as a
								// second result set after the product type row. They are read only
								// if the type row was found.
								reader.NextResult();
								while (reader.Read())
								{
									productType.Attributes.Add(GetProductTypeAttributeFromReader(reader));
								}
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				throw;
			}
			return productType;
		}

		/// <summary>
		/// Adds a product type collection to the product type repository.
		/// </summary>
		/// <param name="productType">The product type to add</param>
		public ProductTypeData AddProductType(ProductTypeData productType, IDbTransaction transaction)
		{
			if (!this.IsCommerceEnabled())
				return productType;

			// boolean that sets if the connection is created in this method or from outside
			bool createConnection = (transaction == null);

			try
			{
				// The new ID is taken from the table's current maximum before the insert. Two adds
				// at the same time could get the same ID, and the procedure then fails.
				productType.Id = GetTableMaxID(Tbl_xml_collection_tbl, 1);

				using (DbConnection conn = this.GetInitializedDBConnection())
				using (Command = GetInitializedDBCommand(createConnection ? conn : transaction.Connection))
				{
					Command.CommandText = Proc_addProductType;
					Command.CommandType = CommandType.StoredProcedure;
					Command.Parameters.Add(InParameter("xid", productType.Id, DbType.Int64, 8));
					Command.Parameters.Add(InParameter("CollectionTitle", productType.Title, DbType.String, 75));
					Command.Parameters.Add(InParameter("CollectionDesc", productType.Description, DbType.String, 255));
					Command.Parameters.Add(InParameter("EditXslt", productType.EditXslt, DbType.String, 255));
					Command.Parameters.Add(InParameter("SaveXslt", productType.SaveXslt, DbType.String, 255));
					Command.Parameters.Add(InParameter("Xslt1", productType.Xslt1, DbType.String, 255));
					Command.Parameters.Add(InParameter("Xslt2", productType.Xslt2, DbType.String, 255));
					Command.Parameters.Add(InParameter("Xslt3", productType.Xslt3, DbType.String, 255));
					Command.Parameters.Add(InParameter("Xslt4", productType.Xslt4, DbType.String, 255));
					Command.Parameters.Add(InParameter("Xslt5", productType.Xslt5, DbType.String, 255));
					Command.Parameters.Add(InParameter("XmlSchema", productType.XmlSchema, DbType.String, 255));
					Command.Parameters.Add(InParameter("XmlNameSpace", productType.XmlNameSpace, DbType.String, 255));
					Command.Parameters.Add(InParameter("XmlAdvConfig", productType.XmlAdvConfig, DbType.String, 255));
					Command.Parameters.Add(InParameter("UserID", productType.UserId, DbType.Int64, 8));
					Command.Parameters.Add(InParameter("EditorFName", productType.EditorFirstName, DbType.String, 50));
					Command.Parameters.Add(InParameter("EditorLName", productType.EditorLastName, DbType.String, 50));
					Command.Parameters.Add(InParameter("PhysicalPath", productType.PhysicalPath, DbType.String, 255));
					Command.Parameters.Add(InParameter("LogicalPath", productType.LogicalPath, DbType.String, 255));
					Command.Parameters.Add(InParameter("DefaultXslt", Convert.ToInt32(productType.DefaultXslt), DbType.Int32, 4));
					Command.Parameters.Add(InParameter("PackageXlst", System.DBNull.Value, DbType.String, 255));
					Command.Parameters.Add(InParameter("PackageDisplayXslt", System.DBNull.Value, DbType.String, 255));

					Command.Parameters.Add(InParameter("FieldList", System.DBNull.Value, DbType.String, 255));
					Command.Parameters.Add(InParameter("ConfigType", (int)EkEnumeration.XmlConfigType.CommerceProductType, DbType.Int32, 4));
					// The entry class is sent as its hash code. For an enum that is its underlying
					// number, so the stored value follows the enum's numbering.
					Command.Parameters.Add(InParameter("secondconfig", productType.EntryClass.GetHashCode(), DbType.Int32, 4));
					Command.Parameters.Add(InParameter("subscriptionProvider", productType.SubscriptionProvider, DbType.String, 500));
					// The transaction is bound only when one was given. Otherwise the method opens
					// and commits on its own connection.
					if (!createConnection)
					{
						Command.Transaction = transaction as DbTransaction;
					}
					else
					{
						conn.Open();
					}
					Command.ExecuteNonQuery();
				}
			}
			catch (SqlException ex)
			{
				// The ID is cleared so a caller that catches the error does not keep an ID that
				// was never saved.
				productType.Id = 0L;
				// Severity 16 is treated as a duplicate title. The server message is used as a
				// format string with the title filled into any {0} placeholder, so braces in the
				// message would make string.Format throw.
				if (ex.Class == 16)//duplicate id
					throw new TitleAlreadyExistsException(string.Format(ex.Message, productType.Title));
				else
					throw;
			}
			return productType;
		}

		/// <summary>
		/// Updates an existing product type collection.
		/// </summary>
		/// <param name="productType">The product type collection to update</param>
		public ProductTypeData UpdateProductType(ProductTypeData productType, IDbTransaction transaction)
		{
			if (!this.IsCommerceEnabled())
				return productType;

			// boolean that sets if the connection is created in this method or from outside
			bool createConnection = (transaction == null);

			try
			{
				using (DbConnection conn = this.GetInitializedDBConnection())
				using (Command = GetInitializedDBCommand(createConnection ? conn : transaction.Connection))
				{
					// The transaction is set here and again below before running. Setting it twice
					// is harmless.
					if (!createConnection)
					{
						Command.Transaction = (DbTransaction)transaction;
					}
					Command.CommandText = Proc_updateProductType;
					Command.CommandType = CommandType.StoredProcedure;
					Command.Parameters.Add(InParameter("xid", productType.Id, DbType.Int64, 8));
					Command.Parameters.Add(InParameter("CollectionTitle", productType.Title, DbType.String, 75));
					Command.Parameters.Add(InParameter("CollectionDesc", productType.Description, DbType.String, 255));
					Command.Parameters.Add(InParameter("EditXslt", productType.EditXslt, DbType.String, 255));
					Command.Parameters.Add(InParameter("SaveXslt", productType.SaveXslt, DbType.String, 255));
					Command.Parameters.Add(InParameter("Xslt1", productType.Xslt1, DbType.String, 255));
					Command.Parameters.Add(InParameter("Xslt2", productType.Xslt2, DbType.String, 255));
					Command.Parameters.Add(InParameter("Xslt3", productType.Xslt3, DbType.String, 255));
					Command.Parameters.Add(InParameter("Xslt4", productType.Xslt4, DbType.String, 255));
					Command.Parameters.Add(InParameter("Xslt5", productType.Xslt5, DbType.String, 255));
					Command.Parameters.Add(InParameter("XmlSchema", productType.XmlSchema, DbType.String, 255));
					Command.Parameters.Add(InParameter("XmlNameSpace", productType.XmlNameSpace, DbType.String, 255));
					Command.Parameters.Add(InParameter("XmlAdvConfig", productType.XmlAdvConfig, DbType.String, 255));
					Command.Parameters.Add(InParameter("UserID", productType.UserId, DbType.Int64, 8));
					Command.Parameters.Add(InParameter("EditorFName", productType.EditorFirstName, DbType.String, 50));
					Command.Parameters.Add(InParameter("EditorLName", productType.EditorLastName, DbType.String, 50));
					Command.Parameters.Add(InParameter("PhysicalPath", productType.PhysicalPath, DbType.String, 255));
					Command.Parameters.Add(InParameter("LogicalPath", productType.LogicalPath, DbType.String, 255));
					Command.Parameters.Add(InParameter("DefaultXslt", Convert.ToInt32(productType.DefaultXslt), DbType.Int32, 4));
					// The length comes from the value itself, so PackageXslt, PackageDisplayXslt
					// and FieldList must not be null here or this throws before the command runs.
					// Add sends nulls for these three instead.
					Command.Parameters.Add(InParameter("PackageXlst", productType.PackageXslt, DbType.String, productType.PackageXslt.Length));
					Command.Parameters.Add(InParameter("PackageDisplayXslt", productType.PackageDisplayXslt, DbType.String, productType.PackageDisplayXslt.Length));

					Command.Parameters.Add(InParameter("FieldList", productType.FieldList, DbType.String, productType.FieldList.Length));
					Command.Parameters.Add(InParameter("ConfigType", (int)EkEnumeration.XmlConfigType.CommerceProductType, DbType.Int32, 4));
					Command.Parameters.Add(InParameter("secondconfig", productType.EntryClass.GetHashCode(), DbType.Int32, 4));
					Command.Parameters.Add(InParameter("subscriptionProvider", productType.SubscriptionProvider, DbType.String, 500));
					if (!createConnection)
					{
						Command.Transaction = (DbTransaction)transaction;
					}
					else
					{
						conn.Open();
					}
					Command.ExecuteNonQuery();
				}
			}
			catch (SqlException ex)
			{
				// The ID is cleared on failure even though the row already existed, so a caller
				// that catches this loses the ID it passed in.
				productType.Id = 0L;
				Jallavik.Cms.EkException.LogException(ex);
				throw;
			}
			return productType;
		}

		/// <summary>
		/// Deletes a product type collection from the product type repository.
		/// </summary>
		/// <param name="productTypeId">The unique ID of the product type collection to delete.</param>
		public void DeleteProductType(long productTypeId)
		{
			if (!this.IsCommerceEnabled())
			{
				return;
			}
			try
			{
				using (DbConnection conn = this.GetInitializedDBConnection())
				using (Command = GetInitializedDBCommand(conn))
				{
					Command.CommandText = Proc_deleteProductType;
					Command.CommandType = CommandType.StoredProcedure;
					Command.Parameters.Add(InParameter("xid", productTypeId, DbType.Int64, 8));

					conn.Open();
					Command.ExecuteNonQuery();
				}
			}
			catch (SqlException ex)
			{
				EkException.LogException(ex);
				throw;
			}
		}

		#endregion

		#region Public - thumbnail methods

		/// <summary>
		/// Removes all the thumbnails for a given product type that weren't part of the exclusion list.
		/// </summary>
		/// <param name="productTypeId">ID of the product type.</param>
		/// <param name="exclusionList">The list of thumbnail IDs to keep (not delete).</param>
		/// <param name="transaction">The transaction to use for deleting.</param>
		public void RemoveThumbnailDefaults(long productTypeId, List<long> exclusionList, IDbTransaction transaction)
		{

			if (false == this.IsCommerceEnabled())
			{
				return;
			}

			string exclusions = "";

			// boolean that sets if the connection is created in this method or from outside
			bool createConnection = (transaction == null);

			try
			{
				using (DbConnection conn = this.GetInitializedDBConnection())
				using (Command = GetInitializedDBCommand(createConnection ? conn : transaction.Connection))
				{

					// With no exclusions, every default for the type is removed.
					if (exclusionList.Count == 0)
					{
						Command.CommandText = "DELETE from media_default_tbl WHERE product_type_id = @productTypeId";
					}
					else
					{
						for (int i = 0; i < exclusionList.Count; i++)
						{
							exclusions += (exclusions != "" ? "," : "") + exclusionList[i].ToString();
						}
						// The IDs are joined into the SQL text. They are longs, so only digits and
						// a minus sign can appear. An empty list takes the branch above and
						// deletes every thumbnail default for the product type.
						Command.CommandText = "DELETE from media_default_tbl WHERE product_type_id = @productTypeId and NOT (mediaId IN (" + exclusions + "))";
					}

					Command.CommandType = CommandType.Text;
					Command.Parameters.Add(InParameter("productTypeId", productTypeId, DbType.Int64, 8));
					if (!createConnection)
					{
						Command.Transaction = transaction as DbTransaction;
					}
					else
					{
						conn.Open();
					}
					Command.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				throw;
			}
		}

		/// <summary>
		/// Retrieves a list of thumbnail defaults.
		/// </summary>
		/// <param name="criteria">Gets a list of thumbnail defaults for a product type</param>
		/// <returns>A list of thumbnails</returns>
		public List<ThumbnailDefaultData> GetThumbnailDefaultList(Criteria<ThumbnailDefaultProperty> criteria)
		{

			List<ThumbnailDefaultData> thumbnails = new List<ThumbnailDefaultData>();

			// Get cms property to sql column mapping
			Dictionary<ThumbnailDefaultProperty, string> columnMap = GetThumbnailDefaultColumnMap();

			// The column map is built before the commerce check, but on the disabled path it is
			// not used.
			if (false == this.IsCommerceEnabled())
			{
				return (thumbnails);
			}

			// Connect to sql and execute sproc using criteria as param
			try
			{
				using (DbConnection conn = Connection = this.GetInitializedDBConnection())
				using (DbCommand cmd = GetInitializedDBCommand(Connection))
				{
					// Generate sql parameters from criteria
					criteria.PopulateCommand(cmd, columnMap, Table_Media_Default);

					// Open connection execute and retrieve the data
					conn.Open();
					using (DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
					{
						while (reader.Read())
						{
							thumbnails.Add(GetThumbnailDefaultFromReader(reader));
						}

						// Second result set: total count for paging.
						reader.NextResult();
						reader.Read();
						criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
					}
				}
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				throw;
			}
			return thumbnails;
		}

		/// <summary>
		/// Deletes all the thumbnail defaults for a specific product type.
		/// </summary>
		/// <param name="productTypeId">The ID of the product type.</param>
		/// <param name="transaction">The database transaction to use when deleting.</param>
		public void DeleteThumbnailDefaultForProductType(long productTypeId, IDbTransaction transaction)
		{
			if (!this.IsCommerceEnabled())
			{
				return;
			}
			// boolean that sets if the connection is created in this method or from outside
			bool createConnection = (transaction == null);

			try
			{
				using (DbConnection conn = this.GetInitializedDBConnection())
				using (Command = GetInitializedDBCommand(createConnection ? conn : transaction.Connection))
				{
					Command.CommandText = Proc_ThumbnailDefault_Delete;
					Command.CommandType = CommandType.StoredProcedure;
					Command.Parameters.Add(InParameter("productTypeId", productTypeId, DbType.Int64, 8));

					if (!createConnection)
					{
						Command.Transaction = transaction as DbTransaction;
					}
					else
					{
						conn.Open();
					}
					Command.ExecuteNonQuery();
				}
			}
			catch (SqlException ex)
			{
				EkException.LogException(ex);
				throw;
			}
		}

		/// <summary>
		/// Deletes a single thumbnail default.
		/// </summary>
		/// <param name="thumbnailDefaultId">The ID of the thumbnail default.</param>
		/// <param name="transaction">The database transaction to use when deleting.</param>
		public void DeleteThumbnailDefault(long thumbnailDefaultId, IDbTransaction transaction)
		{
			if (!this.IsCommerceEnabled())
			{
				return;
			}
			// boolean that sets if the connection is created in this method or from outside
			bool createConnection = (transaction != null) ? false : true;

			try
			{
				using (DbConnection conn = this.GetInitializedDBConnection())
				using (Command = GetInitializedDBCommand(createConnection ? conn : transaction.Connection))
				{
					Command.CommandText = Proc_ThumbnailDefault_Delete;
					Command.CommandType = CommandType.StoredProcedure;
					// The ID is sent as mediaId to the same procedure that also receives
					// productTypeId for per-type deletes, so the procedure chooses its mode from
					// whichever parameter is given.
					Command.Parameters.Add(InParameter("mediaId", thumbnailDefaultId, DbType.Int64, 8));

					if (!createConnection)
					{
						Command.Transaction = transaction as DbTransaction;
					}
					else
					{
						conn.Open();
					}
					Command.ExecuteNonQuery();
				}
			}
			catch (SqlException ex)
			{
				Jallavik.Cms.EkException.LogException(ex);
				throw;
			}
		}

		/// <summary>
		/// Adds a thumbnail default to the commerce system.
		/// </summary>
		/// <param name="productTypeId">The unique ID of the product type collection to associate with the thumbnail.</param>
		/// <param name="thumbnail">The thumbnail default to add to the commerce system.</param>
		/// <param name="transaction">The database transaction to wrap the operation in.</param>
		/// <returns>The ID of the newly created thumbnail default.</returns>
		public long AddThumbnailDefault(long productTypeId, ThumbnailDefaultData thumbnail, IDbTransaction transaction)
		{
			if (false == this.IsCommerceEnabled())
			{
				// Returns 0 as the ID when commerce is off.
				return (0);

			}

			// boolean that sets if the connection is created in this method or from outside
			bool createConnection = (transaction == null);

			try
			{
				using (DbConnection conn = this.GetInitializedDBConnection())
				using (Command = GetInitializedDBCommand(createConnection ? conn : transaction.Connection))
				{
					Command.CommandText = Proc_ThumbnailDefault_Create;
					Command.CommandType = CommandType.StoredProcedure;
					// The new media ID comes back through this output parameter. It is read only
					// after ExecuteNonQuery.
					Command.Parameters.Add(OutParameter("mediaId", 0, DbType.Int64, 8));
					Command.Parameters.Add(InParameter("productTypeId", productTypeId, DbType.Int64, 8));
					Command.Parameters.Add(InParameter("title", thumbnail.Title, DbType.String, 50));
					Command.Parameters.Add(InParameter("fileNameFormat", thumbnail.FileNameFormat, DbType.String, 50));
					Command.Parameters.Add(InParameter("mimeType", thumbnail.MimeType, DbType.String, 50));
					Command.Parameters.Add(InParameter("width", thumbnail.Width, DbType.Int32, 4));
					Command.Parameters.Add(InParameter("height", thumbnail.Height, DbType.Int32, 4));
					if (!createConnection)
					{
						Command.Transaction = transaction as DbTransaction;
					}
					else
					{
						conn.Open();
					}
					Command.ExecuteNonQuery();
					// A null output value becomes 0.
					thumbnail.Id = EkFunctions.ReadDbLong(Command.Parameters["mediaId"].Value, 0);
				}
			}
			catch (SqlException ex)
			{
				thumbnail.Id = 0L;
				Jallavik.Cms.EkException.LogException(ex);
				throw;
			}
			return (thumbnail.Id);
		}

		/// <summary>
		/// Updates a thumbnail default in the commerce system.
		/// </summary>
		/// <param name="thumbnail">The thumbnail default to update.</param>
		/// <param name="transaction">The database transaction to wrap the operation in.</param>
		public void UpdateThumbnailDefault(ThumbnailDefaultData thumbnail, IDbTransaction transaction)
		{
			if (!this.IsCommerceEnabled())
			{
				return;
			}
			// boolean that sets if the connection is created in this method or from outside
			bool createConnection = (transaction != null) ? false : true;

			try
			{
				using (DbConnection conn = this.GetInitializedDBConnection())
				using (Command = GetInitializedDBCommand(createConnection ? conn : transaction.Connection))
				{
					if (!createConnection)
					{
						Command.Transaction = (DbTransaction)transaction;
					}
					Command.CommandText = Proc_ThumbnailDefault_Update;
					Command.CommandType = CommandType.StoredProcedure;
					Command.Parameters.Add(InParameter("mediaId", thumbnail.Id, DbType.Int64, 8));
					Command.Parameters.Add(InParameter("title", thumbnail.Title, DbType.String, 50));
					Command.Parameters.Add(InParameter("fileNameFormat", thumbnail.FileNameFormat, DbType.String, 50));
					Command.Parameters.Add(InParameter("mimeType", thumbnail.MimeType, DbType.String, 50));
					Command.Parameters.Add(InParameter("width", thumbnail.Width, DbType.Int32, 4));
					Command.Parameters.Add(InParameter("height", thumbnail.Height, DbType.Int32, 4));
					if (!createConnection)
					{
						Command.Transaction = (DbTransaction)transaction;
					}
					else
					{
						conn.Open();
					}
					Command.ExecuteNonQuery();
				}
			}
			catch (SqlException ex)
			{
				Jallavik.Cms.EkException.LogException(ex);
				throw;
			}
		}
		#endregion

		#region Public - product type attribute methods

		/// <summary>
		/// Removes all the attributes based on the exclusion list.
		/// </summary>
		/// <param name="productTypeId">The product type ID.</param>
		/// <param name="exclusionList">The list of IDs to not delete.</param>
		/// <param name="transaction">The database transaction to use.</param>
		public void RemoveAttributes(long productTypeId, List<long> exclusionList, IDbTransaction transaction)
		{
			if (!this.IsCommerceEnabled())
			{
				return;
			}
			List<long> toRemoveList = new List<long>();

			string exclusions = "";

			// boolean that sets if the connection is created in this method or from outside
			bool createConnection = (transaction == null);

			try
			{
				using (DbConnection conn = this.GetInitializedDBConnection())
				using (Command = GetInitializedDBCommand(createConnection ? conn : transaction.Connection))
				{

					if (exclusionList.Count == 0)
					{
						Command.CommandText = "SELECT type_attribute_id from catalog_type_attribute_tbl WHERE product_type_id = @tid";
					}
					else
					{
						for (int i = 0; i < exclusionList.Count; i++)
						{
							exclusions += (exclusions != "" ? "," : "") + exclusionList[i].ToString();
						}
						// Same join as the thumbnail removal. An empty exclusion list selects
						// every attribute of the product type for removal.
						Command.CommandText = "SELECT type_attribute_id from catalog_type_attribute_tbl WHERE product_type_id = @tid and NOT (type_attribute_id IN (" + exclusions + "))";
					}

					Command.CommandType = CommandType.Text;
					Command.Parameters.Add(InParameter("tid", productTypeId, DbType.Int64, 8));
					if (!createConnection)
					{
						Command.Transaction = transaction as DbTransaction;
					}
					else
					{
						conn.Open();
					}
					// The reader is fully read and closed before any delete starts. The deletes
					// below reuse the shared Command property and the same transaction, and one
					// connection cannot run a second command while a reader is still open.
					using (DbDataReader dbR = Command.ExecuteReader())
					{
						while (dbR.Read())
						{
							toRemoveList.Add(EkFunctions.ReadDbLong(dbR["type_attribute_id"], 0));
						}
					}
				}
				for (int i = 0; i < toRemoveList.Count; i++)
				{
					// Each attribute is deleted with forceDelete set, so attributes still used by
					// products are removed too. Each delete runs in the given transaction, or on
					// its own connection when none is given.
					DeleteProductTypeAttribute(toRemoveList[i], true, transaction);
				}
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				throw;
			}
		}

		/// <summary>
		/// Adds an attribute to a product type.
		/// </summary>
		/// <param name="productTypeId">The product type ID.</param>
		/// <param name="attribute">The attribute to add.</param>
		/// <param name="transaction">The database transaction to use when adding.</param>
		/// <returns>The ID of the attribute</returns>
		public long AddProductTypeAttribute(long productTypeId, ProductTypeAttributeData attribute, IDbTransaction transaction)
		{
			if (!this.IsCommerceEnabled())
			{
				return (0);
			}
			// boolean that sets if the connection is created in this method or from outside
			bool createConnection = (transaction == null);

			long id = 0;
			try
			{
				// With an outside transaction no connection of its own is created, so the null
				// connection passed to using is simply not disposed, and the caller's connection
				// stays open.
				using (DbConnection conn = createConnection ? this.GetInitializedDBConnection() : null)
				using (Command = GetInitializedDBCommand((DbConnection)(createConnection ? conn : transaction.Connection), Proc_ProductTypeAttribute_Create))
				{
					Command.Parameters.Add(OutParameter("typeAttributeId", id, DbType.Int64, 8));
					Command.Parameters.Add(InParameter("productTypeId", productTypeId, DbType.Int64, 8));
					Command.Parameters.Add(InParameter("attributeName", attribute.Name, DbType.String, 100));
					Command.Parameters.Add(InParameter("displayOrder", attribute.DisplayOrder, DbType.Int32, 4));
					Command.Parameters.Add(InParameter("dataType", attribute.DataType, DbType.Int32, 4));
					Command.Parameters.Add(InParameter("defaultValue", attribute.DefaultValue, DbType.String, 1000));
					Command.Parameters.Add(InParameter("activeStatus", attribute.ActiveStatus, DbType.Int32, 4));
					if (!createConnection)
					{
						Command.Transaction = transaction as DbTransaction;
					}
					else
					{
						conn.Open();
					}
					Command.ExecuteNonQuery();
					// The new attribute ID is read from the output parameter. A null value becomes
					// 0.
					attribute.Id = EkFunctions.ReadDbLong(Command.Parameters["typeAttributeId"].Value, 0);
				}
			}
			catch (SqlException ex)
			{
				EkException.LogException(ex);
				throw;
			}
			return (attribute.Id);
		}

		/// <summary>
		/// Updates an existing attribute for a product type.
		/// </summary>
		/// <param name="attribute">The attribute data to use when updating.</param>
		/// <param name="transaction">The database transaction to use when updating.</param>
		public void UpdateProductTypeAttribute(ProductTypeAttributeData attribute, IDbTransaction transaction)
		{
			if (!this.IsCommerceEnabled())
			{
				return;
			}
			// boolean that sets if the connection is created in this method or from outside
			bool createConnection = (transaction == null);

			try
			{
				using (DbConnection conn = createConnection ? this.GetInitializedDBConnection() : null)
				using (Command = GetInitializedDBCommand((DbConnection)(createConnection ? conn : transaction.Connection), Proc_ProductTypeAttribute_Update))
				{
					Command.Parameters.Add(InParameter("typeAttributeId", attribute.Id, DbType.Int64, 8));
					Command.Parameters.Add(InParameter("attributeName", attribute.Name, DbType.String, 100));
					Command.Parameters.Add(InParameter("displayOrder", attribute.DisplayOrder, DbType.Int32, 4));
					Command.Parameters.Add(InParameter("dataType", attribute.DataType, DbType.Int32, 4));
					Command.Parameters.Add(InParameter("defaultValue", attribute.DefaultValue, DbType.String, 1000));
					Command.Parameters.Add(InParameter("activeStatus", attribute.ActiveStatus, DbType.Int32, 4));
					if (!createConnection)
					{
						Command.Transaction = transaction as DbTransaction;
					}
					else
					{
						conn.Open();
					}
					Command.ExecuteNonQuery();
				}
			}
			catch (SqlException ex)
			{
				EkException.LogException(ex);
				throw;
			}
		}

		/// <summary>
		/// Deletes a product type attribiute.
		/// </summary>
		/// <param name="attributeId">The ID of the attribute to delete.</param>
		/// <param name="forceDelete">Sets whether to delete, even if the attribute is associated with a product.</param>
		/// <param name="transaction">The database transaction to use when deleting.</param>
		public void DeleteProductTypeAttribute(long attributeId, bool forceDelete, IDbTransaction transaction)
		{
			if (!this.IsCommerceEnabled())
			{
				return;
			}
			// boolean that sets if the connection is created in this method or from outside
			bool createConnection = (transaction == null);

			try
			{
				using (DbConnection conn = createConnection ? this.GetInitializedDBConnection() : null)
				using (Command = GetInitializedDBCommand((DbConnection)(createConnection ? conn : transaction.Connection), Proc_ProductTypeAttribute_Delete))
				{
					Command.Parameters.Add(InParameter("typeAttributeId", attributeId, DbType.Int64, 8));
					// forceDelete set to true removes the attribute even when products use it.
					Command.Parameters.Add(InParameter("forceDelete", forceDelete, DbType.Boolean, 4));
					if (!createConnection)
					{
						Command.Transaction = transaction as DbTransaction;
					}
					else
					{
						conn.Open();
					}
					Command.ExecuteNonQuery();
				}
			}
			catch (SqlException ex)
			{
				EkException.LogException(ex);
				throw;
			}
		}

		/// <summary>
		/// Retrieves a list a product type attribute based on the provided criteria.
		/// </summary>
		/// <param name="criteria">A product type attribute criteria specifying how to retrieve the list.</param>
		/// <returns>A list of product tyep attributes.</returns>
		public List<ProductTypeAttributeData> GetProductTypeAttributeList(Criteria<ProductTypeAttributeProperty> criteria)
		{
			List<ProductTypeAttributeData> attributes = new List<ProductTypeAttributeData>();

			// Get cms property to sql column mapping
			Dictionary<ProductTypeAttributeProperty, string> columnMap = GetProductTypeAttributeColumnMap();

			// An empty list is returned when commerce is off; paging info is left unchanged.
			if (!this.IsCommerceEnabled())
			{
				return attributes;
			}
			// Connect to sql and execute sproc using criteria as param
			try
			{
				using (DbConnection conn = Connection = this.GetInitializedDBConnection())
				using (DbCommand cmd = GetInitializedDBCommand(Connection))
				{
					// Generate sql parameters from criteria
					criteria.PopulateCommand(cmd, columnMap, Table_ProductType_Attribute);

					// Open connection execute and retrieve the data
					conn.Open();
					using (DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
					{
						while (reader.Read())
						{
							attributes.Add(GetProductTypeAttributeFromReader(reader));
						}

						// Second result set: total count for paging.
						reader.NextResult();
						reader.Read();
						criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
					}
				}
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				throw;
			}
			return attributes;
		}


		#endregion

		#region Private
		/// <summary>
		/// Builds one attribute from the current reader row, so the caller must already have called
		/// Read. The enum parse throws if active_status or data_type holds text that names no
		/// member.
		/// </summary>
		private ProductTypeAttributeData GetProductTypeAttributeFromReader(DbDataReader reader)
		{
			ProductTypeAttributeData retVal = new ProductTypeAttributeData();
			retVal.ActiveStatus = (EkEnumeration.ProductTypeAttributeStatus)Enum.Parse(typeof(EkEnumeration.ProductTypeAttributeStatus), EkFunctions.ReadDbString(reader["active_status"]));
			// The string is parsed against the status enum and then cast to the data-type enum, so
			// the value kept is the status member's number. The two enums only line up where those
			// numbers match.
			retVal.DataType = (EkEnumeration.ProductTypeAttributeDataType)Enum.Parse(typeof(EkEnumeration.ProductTypeAttributeStatus), EkFunctions.ReadDbString(reader["data_type"]));
			retVal.DefaultValue = EkFunctions.ReadDbString(reader["default_value"]);
			retVal.DisplayOrder = EkFunctions.ReadDbWholeNumber(reader["display_order"], 0);
			retVal.Id = EkFunctions.ReadDbLong(reader["type_attribute_id"], 0L);
			retVal.Name = EkFunctions.ReadDbString(reader["name"]);
			// DateTime defaults are stored as text and re-written as a short date in the current
			// culture. An empty default is kept as it is; an unparsable one throws here.
			if (retVal.DataType == EkEnumeration.ProductTypeAttributeDataType.DateTime && !string.IsNullOrEmpty(retVal.DefaultValue as string))
			{//don't think the SQL date format can be handled as a string (yyyy-MM-dd) so have to do it this way
				DateTime tempDate = DateTime.Parse(retVal.DefaultValue.ToString());
				retVal.DefaultValue = tempDate.ToString("d");
			}
			return retVal;
		}


		/// <summary>
		/// Maps thumbnail-default properties to media_default_tbl columns for criteria queries.
		/// </summary>
		private Dictionary<ThumbnailDefaultProperty, string> GetThumbnailDefaultColumnMap()
		{
			return new Dictionary<ThumbnailDefaultProperty, string>()
    		{
				{ThumbnailDefaultProperty.Id, "mediaId"},
				{ThumbnailDefaultProperty.ProductTypeId, "product_type_id"},
				{ThumbnailDefaultProperty.Title , "title"},
				{ThumbnailDefaultProperty.FileNameFormat, "file_name_format"},
				{ThumbnailDefaultProperty.MimeType, "mime_type"},
				{ThumbnailDefaultProperty.Width, "width"},
				{ThumbnailDefaultProperty.Height, "height"},
			};
		}

		/// <summary>
		/// Maps attribute properties to catalog_type_attribute_tbl columns for criteria queries.
		/// </summary>
		private Dictionary<ProductTypeAttributeProperty, string> GetProductTypeAttributeColumnMap()
		{
			return new Dictionary<ProductTypeAttributeProperty, string>()
    		{
				{ProductTypeAttributeProperty.Id, "type_attribute_id"},
				{ProductTypeAttributeProperty.ProductTypeId, "product_type_id"},
				{ProductTypeAttributeProperty.Name , "name"},
				{ProductTypeAttributeProperty.DisplayOrder, "display_order"},
				{ProductTypeAttributeProperty.DataType, "data_type"},
				{ProductTypeAttributeProperty.DefaultValue, "default_value"},
				{ProductTypeAttributeProperty.ActiveStatus , "active_status"},
			};
		}

		/// <summary>
		/// Maps product-type properties to columns of the shared collection table for criteria
		/// queries.
		/// </summary>
		private Dictionary<ProductTypeProperty, string> GetProductTypeColumnMap()
		{
			return new Dictionary<ProductTypeProperty, string>()
    		{
				{ProductTypeProperty.Id, "xml_collection_id" },
				{ProductTypeProperty.Title, "collection_title" }, 
				{ProductTypeProperty.Description, "collection_description" },
				{ProductTypeProperty.EditXslt, "edit_xslt"},
				{ProductTypeProperty.SaveXslt, "save_xslt" },
				{ProductTypeProperty.Xslt1, "display_xslt1"},
				{ProductTypeProperty.Xslt2, "display_xslt2" },
				{ProductTypeProperty.Xslt3, "display_xslt3" },
				{ProductTypeProperty.Xslt4, "display_xslt4" },
				{ProductTypeProperty.Xslt5, "display_xslt5" },
				{ProductTypeProperty.XmlSchema, "xml_schema" },
				{ProductTypeProperty.XmlNameSpace, "xml_namespace" },
				{ProductTypeProperty.XmlAdvConfig, "xml_adv_config" },
				{ProductTypeProperty.DateCreated, "date_created" },
				{ProductTypeProperty.DateModified, "last_edit_date" },
				{ProductTypeProperty.UserId, "user_id" },
				{ProductTypeProperty.LastEditFirstName, "last_edit_fname" },
				{ProductTypeProperty.LastEditLastName, "last_edit_lname"},
				{ProductTypeProperty.PhysicalPath, "physical_path" },
				{ProductTypeProperty.LogicalPath, "logical_path" },
				{ProductTypeProperty.DefaultXslt, "default_xslt" },
				{ProductTypeProperty.PackageXslt, "package_xslt" },
				{ProductTypeProperty.PackageDisplayXslt, "package_display_xslt" },
				{ProductTypeProperty.Fieldlist, "fieldlist" },
				{ProductTypeProperty.ConfigurationType, "config_type" },
				{ProductTypeProperty.SecondaryConfigurationType, "second_config_type" }, 
				{ProductTypeProperty.SubscriptionProvider, "subscription_provider" },
			};
		}
		#endregion
	}
}
