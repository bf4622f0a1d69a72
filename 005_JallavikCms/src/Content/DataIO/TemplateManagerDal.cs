/*
 * Loads page templates from the cms_TemplateListView view into TemplateData objects, one page of
 * results per call. GetList hands the criteria the command, the property-to-column map and the
 * view name, and reads each row of the first result set through GetDataFromReader. It writes the
 * count from the second result set to the criteria's paging info. The class holds no state beyond
 * the request information, and every call opens and closes its own connection.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using System.Data.SqlClient;

namespace Jallavik.Cms.Content.DataIO
{
    public class TemplateManagerDal : Jallavik.Cms.DataIO.BaseBusinessDal
    {
        /// <summary>
        /// Name of the view the criteria are run against in GetList.
        /// </summary>
        private const string ViewName = "cms_TemplateListView";

        private TemplateManagerDal() : base(null)
        {
        }

        public TemplateManagerDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Requires non-null criteria with non-null PagingInfo; the list may be shorter than
        /// TotalRecords when only one page is fetched, for example 10 templates returned out of 25.
        /// </summary>
        public List<TemplateData> GetList(TemplateCriteria criteria)
        {
            List<TemplateData> results = new List<TemplateData>();
            Dictionary<TemplateDataProperty, string> columnMap = GetColumnMap();

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // The command is populated before the connection opens, so a failure while
                        // building it happens with no open connection.
                        criteria.PopulateCommand(cmd, columnMap, ViewName);
                        conn.Open();

                        // With CloseConnection, disposing the reader also closes the connection.
                        using (var reader = cmd.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                results.Add(GetDataFromReader(reader));
                            }

                            // Moves to the count result set, which must contain a row whose first
                            // column is a non-null Int32.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch 
            {
                throw;
            }

            return results;
        }

        /// <summary>
        /// Reads one positioned row; type and subtype are cast straight to their enumerations, so a
        /// number with no named member still becomes an enum value.
        /// </summary>
        private TemplateData GetDataFromReader(System.Data.Common.DbDataReader reader)
        {
            TemplateData data = new TemplateData();
            data.Id = Jallavik.Cms.Common.EkFunctions.ReadDbLong(reader["template_id"]);
            data.FileName = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader["template_filename"]);
            data.TemplateName = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader["template_name"]);
            data.Thumbnail = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader["thumbnail"]);
            data.Type = (Cms.Common.EkEnumeration.TemplateType)Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(reader["type"]);
            data.SubType = (Cms.Common.EkEnumeration.TemplateSubType)Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(reader["subtype"]);
            data.Description = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader["description"]);
            data.MasterLayoutID = Jallavik.Cms.Common.EkFunctions.ReadDbLong(reader["layout_id"]);
            data.IsToolbarEnabled = Jallavik.Cms.Common.EkFunctions.ReadDbBool(reader["toolbar_enabled"]);
            return data;
        }

        /// <summary>
        /// Maps each TemplateDataProperty to a column of the view; a new dictionary is created per
        /// GetList call.
        /// </summary>
        private Dictionary<TemplateDataProperty, string> GetColumnMap()
        {
            return new Dictionary<TemplateDataProperty, string>
            {
                { TemplateDataProperty.Id, "template_id" }
                , { TemplateDataProperty.FileName, "template_filename" }
                , { TemplateDataProperty.TemplateName, "template_name"  }
                , { TemplateDataProperty.Thumbnail, "thumbnail" }
                , { TemplateDataProperty.Type, "type" }
                , { TemplateDataProperty.SubType, "subtype" }
                , { TemplateDataProperty.Description, "description" }
                , { TemplateDataProperty.MasterLayoutID, "layout_id" }
                , { TemplateDataProperty.IsToolbarEnabled, "toolbar_enabled" }
            };
        }
    }
}
