/*
 * Reads smart form configuration rows for a criteria query and turns each into a
 * SmartFormConfigurationData. GetList has the criteria build the SQL command against
 * xml_collection_tbl, using the property-to-column map from GetColumnMap. It maps each row through
 * GetSmartFormConfigurationDataFromReader, then reads a second result set whose first column is
 * the total record count and writes it back into criteria.PagingInfo. During row mapping,
 * ParseSchema pulls the schema fragment out of the stored design package XML. The rows come back
 * as the return value, while the total reaches the caller only through the criteria object it
 * passed in.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Xml;

using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.DataIO;

namespace Jallavik.Cms.BusinessObjects.Settings.DataIO
{
    internal class SmartFormConfigurationDal : BaseBusinessDal
    {
        /// <summary>
        /// Parameterless construction is closed off, so instances are made only with request
        /// information, whose ConnectionString GetList uses.
        /// </summary>
        private SmartFormConfigurationDal()
            : base(null)
        {
        }
        public SmartFormConfigurationDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Returns a list of SmartFormConfigurationData objects.
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<SmartFormConfigurationData> GetList(SmartFormConfigurationCriteria criteria)
        {
            // Stays empty when the query matches nothing; the list is returned, never null.
            List<SmartFormConfigurationData> dataList = new List<SmartFormConfigurationData>();
            var columnMap = this.GetColumnMap();
            try
            {
                using (SqlConnection con = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand com = con.CreateCommand())
                    {
                        // The criteria writes the command text and parameters itself from the
                        // column map and the source table. This happens before ExecuteReader, and
                        // the connection is opened only after it.
                        criteria.PopulateCommand(com, columnMap, "xml_collection_tbl");
                        con.Open();
                        // CloseConnection ties the connection to the reader, so disposing the
                        // reader at the end of this block also closes the connection.
                        using (var reader = com.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                dataList.Add(this.GetSmartFormConfigurationDataFromReader(reader));
                            }
                            // The command is expected to return a second result set holding the
                            // total count. If there is none, Read returns false and GetInt32
                            // throws, and the rows already read are lost.
                            reader.NextResult();
                            reader.Read();
                            // For example, a page of 20 rows out of 137 matches leaves dataList
                            // with 20 items and TotalRecords set to 137.
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch
            {
                // Rethrows the original exception unchanged with its stack trace; nothing is
                // caught, wrapped or logged here.
                throw;
            }

            return dataList;
        }

        /// <summary>
        /// Builds an SmartFormConfigurationData object out of a datarow.
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        private SmartFormConfigurationData GetSmartFormConfigurationDataFromReader(IDataReader reader)
        {
            SmartFormConfigurationData data = new SmartFormConfigurationData();

            // Each column is read by name, so the command must select every column named below, or
            // the reader's indexer throws.
            data.Id = EkFunctions.ReadDbLong(reader["xml_collection_id"]);
            data.SmartformTitle = EkFunctions.ReadDbString(reader["collection_title"]);
            data.SmartformDescription = EkFunctions.ReadDbString(reader["collection_description"]);
            data.Xslt1 = EkFunctions.ReadDbString(reader["display_xslt1"]);
            data.Xslt2 = EkFunctions.ReadDbString(reader["display_xslt2"]);
            data.Xslt3 = EkFunctions.ReadDbString(reader["display_xslt3"]);
            data.Xslt4 = EkFunctions.ReadDbString(reader["display_xslt4"]);
            data.Xslt5 = EkFunctions.ReadDbString(reader["display_xslt5"]);
            // XmlSchema is not read from the xml_schema column. It is parsed out of package_xslt,
            // the same column that is also copied raw into PackageXslt below.
            data.XmlSchema = ParseSchema(EkFunctions.ReadDbString(reader["package_xslt"]));
            data.PhysicalPath = EkFunctions.ReadDbString(reader["physical_path"]);
            data.LogicalPath = EkFunctions.ReadDbString(reader["logical_path"]);
            // 0 is passed as the fallback for default_xslt, config_type and second_config_type.
            // The last two are cast straight to enums, and such a cast accepts any integer, even
            // one with no named member.
            data.DefaultXslt = EkFunctions.ReadIntegerValue(reader["default_xslt"], 0);
            data.Type = (EkEnumeration.XmlConfigType)EkFunctions.ReadIntegerValue(reader["config_type"], 0);
            data.SecondType = (EkEnumeration.CatalogEntryType)EkFunctions.ReadIntegerValue(reader["second_config_type"], 0);
            data.FieldList = EkFunctions.ReadDbString(reader["fieldlist"]);
            data.PackageXslt = EkFunctions.ReadDbString(reader["package_xslt"]);
            data.PackageDisplayXslt = EkFunctions.ReadDbString(reader["package_display_xslt"]);

            return data;
        }

        /// <summary>
        /// Parses the smart form schema out of the packageXslt variable
        /// </summary>
        /// <param name="packageXslt"></param>
        /// <returns></returns>
        private string ParseSchema(string packageXslt)
        {
            string schema = String.Empty;
            XmlDocument doc = new XmlDocument();
            // Clearing the resolver stops the parser from fetching any external DTD or entity that
            // the stored package refers to.
            doc.XmlResolver = null;

            // Null or empty input skips parsing and yields an empty string. Non-empty text that is
            // not well-formed XML makes LoadXml throw, which aborts the whole GetList read.
            if (!string.IsNullOrEmpty(packageXslt))
            {
                doc.LoadXml(packageXslt);
                // The path is absolute and has no namespace prefixes, so it matches only when the
                // root is ektdesignpackage_forms and the elements are in no namespace. When
                // several form or schema elements exist, SelectSingleNode takes the first match in
                // document order.
                XmlNode schemaNode = doc.SelectSingleNode("/ektdesignpackage_forms/ektdesignpackage_form/ektdesignpackage_schemas/ektdesignpackage_schema");

                if (schemaNode != null)
                {
                    // InnerXml gives the schema element's children as markup, without the
                    // ektdesignpackage_schema wrapper itself; a schema element with no children
                    // yields an empty string.
                    schema = schemaNode.InnerXml;
                }
            }

            return schema;
        }

        /// <summary>
        /// Maps legacy enums to database column names. 
        /// </summary>
        /// <returns></returns>
        private Dictionary<SmartFormConfigurationProperty, string> GetColumnMap()
        {
            // A new dictionary is built on each call. It lists columns the row mapping never
            // reads, such as user_id, save_xslt, edit_xslt, xml_namespace and xml_adv_config.
            // Those columns reach only the criteria, not the returned objects.
            Dictionary<SmartFormConfigurationProperty, string> dictionary
                = new Dictionary<SmartFormConfigurationProperty, string>()
                {
                    {SmartFormConfigurationProperty.Id, "xml_collection_id"},
                    {SmartFormConfigurationProperty.Description, "collection_description"},
                    {SmartFormConfigurationProperty.Title, "collection_title"},
                    {SmartFormConfigurationProperty.LogicalPath, "logical_path"},
                    {SmartFormConfigurationProperty.PhysicalPath, "physical_path"},
                    {SmartFormConfigurationProperty.UserId, "user_id"},
                    {SmartFormConfigurationProperty.SaveXslt, "save_xslt"},
                    {SmartFormConfigurationProperty.EditXslt, "edit_xslt"},
                    {SmartFormConfigurationProperty.Xslt1, "display_xslt1"},
                    {SmartFormConfigurationProperty.Xslt2, "display_xslt2"},
                    {SmartFormConfigurationProperty.Xslt3, "display_xslt3"},
                    {SmartFormConfigurationProperty.Xslt4, "display_xslt4"},
                    {SmartFormConfigurationProperty.Xslt5, "display_xslt5"},
                    {SmartFormConfigurationProperty.DefaultXslt, "default_xslt"},  
                    {SmartFormConfigurationProperty.XmlSchema, "xml_schema"},
                    {SmartFormConfigurationProperty.XmlNamespace, "xml_namespace"},
                    {SmartFormConfigurationProperty.TypeDetail, "xml_adv_config"},
                    {SmartFormConfigurationProperty.Type, "config_type"},
                    {SmartFormConfigurationProperty.SecondType, "second_config_type"},
                    {SmartFormConfigurationProperty.FieldList, "fieldlist"},
                    {SmartFormConfigurationProperty.PackageXslt, "package_xslt"},
                    {SmartFormConfigurationProperty.PackageDisplayXslt, "package_display_xslt"},

                };

            return dictionary;
        }
    }
}
