/*
 * Reads metadata type definitions from the cms_MetadataListView view into ContentMetaData objects,
 * one page at a time. GetList lets the criteria fill a SQL command using the property-to-column
 * map from GetColumnMap, runs it, and turns each row of the first result set into an object
 * through GetMetadataFromReader. It then stores the count from the second result set in the
 * criteria's paging info. Each call opens and closes its own connection, so calls share nothing
 * beyond the request information given to the constructor.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using System.Data.SqlClient;
using System.Collections.Generic;

namespace Jallavik.Cms.Content.DataIO
{
    internal class MetadataTypeDal : Jallavik.Cms.DataIO.BaseBusinessDal
    {
        /// <summary>
        /// Private parameterless constructor keeps outside code from creating an instance without
        /// request information; the base receives null.
        /// </summary>
        private MetadataTypeDal() : base(null)
        {
        }


        public MetadataTypeDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Precondition: criteria and its PagingInfo are non-null, and the command the criteria
        /// build returns two result sets, page rows first and a single total count second. The
        /// returned list holds only the rows of the requested page while TotalRecords gets the
        /// overall count, for example 3 rows back with a total of 47.
        /// </summary>
        public List<ContentMetaData> GetList(MetadataTypeCriteria criteria)
        {
            List<ContentMetaData> results = new List<ContentMetaData>();
            Dictionary<MetadataTypeProperty, string> columnMap = GetColumnMap();

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // The command is filled before the connection opens; the criteria receives
                        // the map so its property-based terms can be expressed as column names of
                        // the view.
                        criteria.PopulateCommand(cmd, columnMap, "cms_MetadataListView");
                        conn.Open();

                        // CloseConnection ties the connection to the reader, so disposing the
                        // reader also closes the connection.
                        using (var reader = cmd.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                results.Add(GetMetadataFromReader(reader));
                            }

                            // The second result set must hold at least one row whose first column
                            // is a non-null Int32, or GetInt32 throws.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch
            {
                // Rethrows the exception unchanged, keeping its original stack trace.
                throw;
            }

            return results;
        }

        /// <summary>
        /// Maps the row the reader is positioned on; every column named here must exist in the
        /// result, or the indexer throws.
        /// </summary>
        private ContentMetaData GetMetadataFromReader(System.Data.Common.DbDataReader reader)
        {
            ContentMetaData data = new ContentMetaData();
            data.Id = EkFunctions.ReadDbLong(reader["meta_type_id"]);
            data.Language = EkFunctions.ReadDbWholeNumber(reader["meta_language"]);
            data.Name = EkFunctions.ReadDbString(reader["meta_name"]);
            data.Title = EkFunctions.ReadDbString(reader["meta_name_title"]);
            data.DefaultValue = EkFunctions.ReadDbString(reader["meta_default"]);
            data.Required = EkFunctions.ReadDbBool(reader["meta_required"], 0, true);
            data.TagType = Cms.Common.EkFunctions.ReadIntegerValue(reader["meta_tag_type"], 0);
            data.IsEditable = EkFunctions.ReadDbBool(reader["meta_editable"], 0, true);
            data.Separator = EkFunctions.ReadDbString(reader["meta_separator"]);
            data.CaseSensitive = EkFunctions.ReadDbBool(reader["meta_case_sensitive"], 0, true);
            data.RemoveDuplicate = EkFunctions.ReadDbBool(reader["meta_remove_dups"], 0, true);
            data.IsSearchAllowed = EkFunctions.ReadDbBool(reader["meta_allow_search"], 0, true);
            data.IsDisplayable = EkFunctions.ReadDbBool(reader["meta_display"], 0, true);
            data.IsSelectableOnly = EkFunctions.ReadDbBool(reader["selectable_only"], 0, true);
            data.AllowMultiple = EkFunctions.ReadDbBool(reader["allow_multi"], 0, true);
            data.SelectableText = EkFunctions.ReadDbString(reader["meta_selectabletext"]);
            // The object_type column feeds two properties: cast to the MetaDataType enumeration
            // here and kept as the plain number in BlogMetaType.
            data.MetaDataObjectType = (Jallavik.Cms.Common.EkEnumeration.MetaDataType)EkFunctions.ReadDbWholeNumber(reader["object_type"]);
            data.BlogMetaType = EkFunctions.ReadDbWholeNumber(reader["object_type"]);
            data.MetaDisplayEE = EkFunctions.ReadDbBool(reader["meta_display_ee"]);

            return data;
        }

        /// <summary>
        /// Builds a fresh map on every call from MetadataTypeProperty values to view column names;
        /// a property with no entry here has no column the criteria can use.
        /// </summary>
        private Dictionary<MetadataTypeProperty, string> GetColumnMap()
        {
            return new Dictionary<MetadataTypeProperty, string> { 
                { MetadataTypeProperty.Id, "meta_type_id" }
                , { MetadataTypeProperty.Language, "meta_language" }
                , { MetadataTypeProperty.Name, "meta_name"  }
                , { MetadataTypeProperty.Required, "meta_required"  }
                , { MetadataTypeProperty.MetaDataObjectType, "object_type" }
                , { MetadataTypeProperty.Title, "meta_name_title"  }
                , { MetadataTypeProperty.DefaultValue, "meta_default"  }                
                , { MetadataTypeProperty.TagType, "meta_tag_type"  }
                , { MetadataTypeProperty.IsEditable, "meta_editable"  }
                , { MetadataTypeProperty.Separator, "meta_separator"  }
                , { MetadataTypeProperty.CaseSensitive, "meta_case_sensitive"  }
                , { MetadataTypeProperty.RemoveDuplicate, "meta_remove_dups"  }
                , { MetadataTypeProperty.IsSearchAllowed, "meta_allow_search"  }
                , { MetadataTypeProperty.IsDisplayable, "meta_display"  }
                , { MetadataTypeProperty.IsSelectableOnly, "selectable_only"  }
                , { MetadataTypeProperty.AllowMultiple, "allow_multi"  }
                , { MetadataTypeProperty.SelectableText, "meta_selectabletext " }
                , { MetadataTypeProperty.MetaDataVisibility, "meta_display_ee " }
            };
        }

    }
}
