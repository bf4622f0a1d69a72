/*
 * Exports and imports translatable taxonomy names, descriptions, image URLs and link URLs through
 * an XLIFF skeleton. For export, Data runs the cms_getalltaxonomyforxliff stored procedure for
 * this object's language, and SerializeXliffSkeleton writes up to four HTML-encoded subgroups per
 * taxonomy. For import, DeserializeXliffSkeleton builds a separate table with the same column
 * names and leaves the loaded data untouched. UpdateData then sends each parsed row to the
 * cms_updatetaxonomyxliffstring procedure over one open connection. UpdateData reads only the
 * deserialized table, so DeserializeXliffSkeleton must run first.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Data.SqlClient;
using System.Xml.XPath;
using Jallavik.Cms;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    internal class LocalizableTaxonomy : ILocalizable
    {
        private EkRequestInformation requestInfo;
        /// <summary>
        /// Loaded lazily from the database and used only for export.
        /// </summary>
        private DataSet data;
        /// <summary>
        /// Set by DeserializeXliffSkeleton and read only by UpdateData, so the loaded data and the
        /// imported data never mix.
        /// </summary>
        private DataTable deserializedData;

        public LocalizableTaxonomy(EkRequestInformation reqInfo, Jallavik.Cms.Localization.LocalizableCmsObjectType translatableType, long id, int languageId)
        {
            this.requestInfo = reqInfo;
            Id = id;
            LanguageId = languageId;
        }

        private DataSet Data
        {
            get
            {
                if (null == this.data)
                {
                    data = GetTaxonomyData(LanguageId);
                }
                return data;
            }
        }

        public long Id { get; private set; }

        public int LanguageId { get; private set; }

        /// <summary>
        /// "Taxonomy" only when Id is -1; any other id gives an empty title.
        /// </summary>
        public string Title
        {
            get
            {
                if (-1 != Id)
                {
                    return string.Empty;
                }
                return "Taxonomy";
            }
        }

        public virtual object DataObject
        {
            get
            {
                return Data;
            }
        }

        /// <summary>
        /// Counts the rows of the first result set, which loads the data if needed. This assumes
        /// the procedure returned at least one table.
        /// </summary>
        public int ItemCount
        {
            get
            {
                if (null != Data)
                {
                    return Data.Tables[0].Rows.Count;
                }
                return 0;
            }
        }

        public LocalizationJobDataSet.LocalizationSkeletonRow.Types SkeletonType
        {
            get
            {
                return Jallavik.Cms.LocalizationJobDataSet.LocalizationSkeletonRow.Types.TaxonomyInfo;
            }
        }

        public string TypeAbbrev
        {
            get { return "taxo"; }
        }

        public List<NameValueString> Properties
        {
            get { return null; }
        }

        public List<ReferenceFile> ReferenceFiles
        {
            get { return null; }
        }

        public List<NoteData> Notes
        {
            get { return null; }
        }

        public List<CountUnit> Counts
        {
            get { return null; }
        }

        public Jallavik.Cms.Localization.LocalizationState LocalizationState
        {
            get { return Jallavik.Cms.Localization.LocalizationState.Pending; }
        }

        public LocalizableItem LocalizableExportItem { get; set; }

        public bool NeedsTranslationToLanguage(int targetLanguageId)
        {
            // If the target language is the same language as the source, there's no need to translate it.
            return LanguageId != targetLanguageId;
        }

        public string SerializeXliffSkeleton(XliffSkeleton skeleton)
        {
            StringBuilder sb = new StringBuilder();
            try
            {
                // Reading Data runs the stored procedure on first use; only the first result set
                // is exported.
                foreach (DataRow row in Data.Tables[0].Rows)
                {
                    StringBuilder sb2 = new StringBuilder();

                    // Convert.ToString turns a DBNull column into an empty string, so null and
                    // empty values are both skipped by the check below.
                    string taxName = Convert.ToString(row["taxonomy_name"]);
                    if (!string.IsNullOrEmpty(taxName))
                    {
                        sb2.Append("<xlf:group resname=\"Title\" maxwidth=\"75\" size-unit=\"char\"><skeleton>");
                        // The text is HTML-encoded so that markup characters in it do not break
                        // the skeleton XML.
                        sb2.Append(EkFunctions.HtmlEncode(taxName));
                        sb2.AppendLine("</skeleton></xlf:group>");
                    }

                    string taxDesc = Convert.ToString(row["taxonomy_description"]);
                    if (!string.IsNullOrEmpty(taxDesc))
                    {
                        sb2.Append("<xlf:group resname=\"Description\" maxwidth=\"255\" size-unit=\"char\"><skeleton>");
                        sb2.Append(EkFunctions.HtmlEncode(taxDesc));
                        sb2.AppendLine("</skeleton></xlf:group>");
                    }

                    string taxImage = Convert.ToString(row["image_url"]);
                    if (!string.IsNullOrEmpty(taxImage))
                    {
                        // Image and Link allow 510 characters, compared with 75 for Title and 255
                        // for Description.
                        sb2.Append("<xlf:group resname=\"Image\" maxwidth=\"510\" size-unit=\"char\"><skeleton>");
                        sb2.Append(EkFunctions.HtmlEncode(taxImage));
                        sb2.AppendLine("</skeleton></xlf:group>");
                    }

                    string taxLink = Convert.ToString(row["category_url"]);
                    if (!string.IsNullOrEmpty(taxLink))
                    {
                        sb2.Append("<xlf:group resname=\"Link\" maxwidth=\"510\" size-unit=\"char\"><skeleton>");
                        sb2.Append(EkFunctions.HtmlEncode(taxLink));
                        sb2.AppendLine("</skeleton></xlf:group>");
                    }

                    // A taxonomy with all four fields empty gets no group. For example, taxonomy 5
                    // with only a name gives resname="5" around a single Title subgroup.
                    if (sb2.Length > 0)
                    {
                        sb.Append("<xlf:group resname=\"");
                        sb.Append(row["taxonomy_id"]);
                        sb.AppendLine("\" tellara:required=\"false\">");
                        sb.Append(sb2);
                        sb.AppendLine("</xlf:group>");
                    }
                }
            }
            catch (Exception exc)
            {
                EkException.ThrowException(exc);
            }
            return sb.ToString();
        }



        public LocalizableCmsObjectType LocalizableType
        {
            get
            {
                return LocalizableCmsObjectType.Taxonomy;
            }
        }

        public DateTime DateModified
        {
            get { return DateTime.MaxValue; } // forces the taxonomy to always be redeserialized
        }

        public void DeserializeXliffSkeleton(XliffSkeleton skeleton)
        {
            // deserializedData is set to an empty table first and is replaced by the filled table
            // only after parsing succeeds.
            deserializedData = new DataTable();

            DataTable dt = deserializedData;
            XPathNodeIterator xni = null;
            int count = 0;

            try
            {
                dt = new DataTable("Taxonomy");

                // These column names match those of the loaded data and the names UpdateData
                // reads, so both sides use the same keys.
                DataColumn colTaxId = new DataColumn("taxonomy_id");
                colTaxId.DataType = System.Type.GetType("System.Int64");
                dt.Columns.Add(colTaxId);

                DataColumn colTaxName = new DataColumn("taxonomy_name");
                colTaxName.DataType = System.Type.GetType("System.String");
                dt.Columns.Add(colTaxName);

                DataColumn colTaxDescription = new DataColumn("taxonomy_description");
                colTaxDescription.DataType = System.Type.GetType("System.String");
                dt.Columns.Add(colTaxDescription);

                DataColumn colTaxImage = new DataColumn("image_url");
                colTaxImage.DataType = System.Type.GetType("System.String");
                dt.Columns.Add(colTaxImage);

                DataColumn colTaxLink = new DataColumn("category_url");
                colTaxLink.DataType = System.Type.GetType("System.String");
                dt.Columns.Add(colTaxLink);

                // Selects the outer per-taxonomy groups; the four subgroups are read relative to
                // each one.
                xni = skeleton.Select(skeleton.XliffBody, "xlf:group[@resname]");

                if (null != xni)
                {
                    count = xni.Count;

                    for (int i = 0; i < count; i++)
                    {
                        DataRow newrow = dt.NewRow();

                        xni.MoveNext();
                        // The resname becomes the taxonomy id, with 0 as the fallback value.
                        newrow["taxonomy_id"] = skeleton.GetValueAsLong(xni.Current, "@resname", 0);
                        // A subgroup that is missing, for example one skipped on export because it
                        // was empty, is stored as an empty string and later written as empty.
                        newrow["taxonomy_name"] = skeleton.GetValueAsString(xni.Current, "xlf:group[@resname='Title']/skeleton", string.Empty);
                        newrow["taxonomy_description"] = skeleton.GetValueAsString(xni.Current, "xlf:group[@resname='Description']/skeleton", string.Empty);
                        newrow["image_url"] = skeleton.GetValueAsString(xni.Current, "xlf:group[@resname='Image']/skeleton", string.Empty);
                        newrow["category_url"] = skeleton.GetValueAsString(xni.Current, "xlf:group[@resname='Link']/skeleton", string.Empty);
                        dt.Rows.Add(newrow);
                    }
                }

                deserializedData = dt;
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
        }

        public void UpdateData(int sourceLanguageId)
        {
            try
            {
                // One connection and one command serve all rows. The parameters are cleared on
                // each pass, so the same command can be reused.
                using (SqlConnection conn = new SqlConnection(requestInfo.ConnectionString))
                {
                    using (SqlCommand cmd = new SqlCommand())
                    {
                        cmd.Connection = conn;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandText = "cms_updatetaxonomyxliffstring";

                        conn.Open();

                        // Requires that DeserializeXliffSkeleton has filled deserializedData; the
                        // loaded data is not used here.
                        foreach (DataRow row in deserializedData.Rows)
                        {
                            try
                            {
                                cmd.Parameters.Clear();
                                cmd.Parameters.Add("@taxonomyid", SqlDbType.BigInt).Value = Convert.ToInt64(row["taxonomy_id"]);
                                // The row is written in this object's language; sourceLanguageId
                                // is not passed to the procedure.
                                cmd.Parameters.Add("@languageid", SqlDbType.Int).Value = LanguageId;
                                cmd.Parameters.Add("@taxonomyname", SqlDbType.NVarChar).Value = Convert.ToString(row["taxonomy_name"]);
                                cmd.Parameters.Add("@taxonomydescription", SqlDbType.NVarChar).Value = Convert.ToString(row["taxonomy_description"]);
                                cmd.Parameters.Add("@taxonomyimage", SqlDbType.NVarChar).Value = Convert.ToString(row["image_url"]);
                                cmd.Parameters.Add("@taxonomylink", SqlDbType.NVarChar).Value = Convert.ToString(row["category_url"]);

                                // Runs once per row. An IndexOutOfRangeException skips only that
                                // row; any other error leaves the loop through the outer catch,
                                // and rows already sent are not undone by this method.
                                cmd.ExecuteNonQuery();
                            }
                            catch (IndexOutOfRangeException) { }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
        }

        /// <summary>
        /// Runs the stored procedure for the given language and returns every result set it
        /// produces in a new DataSet.
        /// </summary>
        private DataSet GetTaxonomyData(int languageId)
        {
            SqlDataAdapter da = null;
            DataSet ds = new DataSet();

            da = new SqlDataAdapter();
            using (SqlConnection conn = new SqlConnection(requestInfo.ConnectionString))
            {
                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandText = "cms_getalltaxonomyforxliff";
                    cmd.Parameters.Add("@languageid", SqlDbType.Int).Value = languageId;
                    conn.Open();
                    da.SelectCommand = cmd;
                    // Fill adds one table per result set; the callers above read only Tables[0].
                    da.Fill(ds);
                }
            }
            return ds;
        }
    }
}
