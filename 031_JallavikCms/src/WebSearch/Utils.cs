/*
 * Static helpers for the web search, most of them using the default Enterprise Library database.
 * Some resolve physical folder paths under the assets roots, caching the database-built part per
 * root and folder id. Others read integrated folder settings, strip encoded tags and HTML from
 * summaries, and turn a list of XML field criteria into one index query string. The rest collect
 * the taxonomy categories found in search results, filtered by language visibility, and build the
 * XML tree the advanced search page shows.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Text;
using System.Web;
using System.Web.Security;
using System.Text.RegularExpressions;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Xml;
using Microsoft.Practices.EnterpriseLibrary.Data;
using System.Collections.Generic;
using Jallavik.Cms.WebSearch.SearchData;

namespace Jallavik.Cms.WebSearch
{
    public class Utils
    {
        public Utils()
        {
        }

        public const string GetPrivateAssets = "get_privateassets_foruser";
        public static string SQLIndexProvider = "MSIndexServer";
        public static string DialectIndexProvider = "MSIndexDialectServer";
        private static string Pattern = "^lt;|[^&]lt;|^gt;|[^&]gt;|^amp;|[^&]amp;|^quot;|[^&]quot;";
        private static string asciiPattern = "(&)(\\d+)(;)";
        private static string metaNamePattern = "12\\$Tellara\\S+12\\$";
        /// <summary>
        /// Extensions FixFileName keeps as they are. FixFileName re-sorts this shared array in
        /// place with DocComparer before every binary search, so the order it was declared in does
        /// not last past the first call.
        /// </summary>
        private static string[] offExts = { ".doc", ".dot", ".pot", ".pps", ".ppt", ".xla", ".xlc", ".xlm", ".xls", ".xlt", ".xlw", ".txt" };

        /// <summary>
        /// Converts a string to an enum
        /// </summary>
        /// <param name="t">Enumerable asking for.</param>
        /// <param name="Value">Value</param>
        /// <returns></returns>
        public static Object StringToEnum(Type t, string Value)
        {
            // Field names are compared after lowering both sides, so "rank" against
            // typeof(WebSearchOrder) returns the boxed WebSearchOrder.Rank. Static enum fields are
            // read with a null target.
            foreach (System.Reflection.FieldInfo info in t.GetFields())
            {
                if (info.Name.ToLower() == Value.ToLower())
                    return info.GetValue(null);
            }
            // When no field name matches, the result is null, so callers must check it before
            // casting or unboxing.
            return null;
        }

        /// <summary>
        /// Gets the Integrated Folder Data list for the portal.  The Integrated Folder Data contains
        /// custom but optional paths to search documents from
        /// </summary>
        /// <returns></returns>
        public static List<IntegratedFolderData> GetCustomFolderPaths()
        {
            // The stored procedure yields one row per integrated folder, and each row is read by
            // column position 0 to 6.
            DatabaseProviderFactory dbFactoryInstance = new DatabaseProviderFactory();
            Database db = dbFactoryInstance.CreateDefault();
            DbCommand dbCommand;
            IDataReader idr = null;
            dbCommand = db.GetStoredProcCommand("get_inheritedsearchconfig");
            var response = new List<IntegratedFolderData>();
            try
            {
                idr = db.ExecuteReader(dbCommand);
                while (idr.Read())
                {
                    IntegratedFolderData data = new IntegratedFolderData();
                    // A NULL column skips its assignment, leaving that property at the
                    // IntegratedFolderData default.
                    if (!idr.IsDBNull(0)) data.TypeId = idr.GetInt32(0);
                    if (!idr.IsDBNull(1)) data.DirectoryName = idr.GetString(1);
                    if (!idr.IsDBNull(2)) data.ExcludeFiles = idr.GetString(2);
                    if (!idr.IsDBNull(3)) data.Recursive = idr.GetBoolean(3);
                    if (!idr.IsDBNull(4)) data.ExcludeDirs = idr.GetString(4);
                    if (!idr.IsDBNull(5)) data.IncludeFiles = idr.GetString(5);
                    if (!idr.IsDBNull(6)) data.AbsolutePath = idr.GetString(6);
                    response.Add(data);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                // The reader is closed on both success and failure, before the path rewriting
                // below runs on the finished list.
                if (idr != null)
                {
                    idr.Close();
                    idr = null;
                }
            }
            // Each non-empty AbsolutePath is turned into the name of its indexed copy. Doubled
            // backslashes are collapsed, the directory part is kept, forward slashes become
            // backslashes and "_indexed" is appended.
            response = response.ConvertAll<IntegratedFolderData>(folData =>
                {
                    if (string.Empty != folData.AbsolutePath)
                    {
                        // Example: D:\\files\\docs\\ collapses to D:\files\docs\, GetDirectoryName
                        // drops the trailing separator, and the result is D:\files\docs_indexed. A
                        // value ending in a file, such as D:\files\docs\a.txt, gives the same
                        // result.
                        folData.AbsolutePath = System.IO.Path.GetDirectoryName(
                        folData.AbsolutePath.Replace("\\\\", "\\")).Replace("/", "\\") + "_indexed";
                        return folData;
                    }

                    return folData;
                });
            return response;
        }

        /// <summary>
        /// Gets the Path for the folder type. This is used for the custom folder type integration.
        /// </summary>
        /// <returns></returns>
        public static string GetFolderPathForID(long folderID, bool isPrivate, HttpContext context)
        {
            string FolderPath = "";

            // isPrivate chooses the private or the public assets root, mapped to a physical path
            // for the current request.
            if (isPrivate)
            {
                FolderPath = context.Request.MapPath("~/privateassets");
            }
            else
            {
                FolderPath = context.Request.MapPath("~/assets");
            }
            // Folder 0 returns "<root>\0" at once, with no database call and no caching.
            if (folderID == 0)
                return FolderPath + "\\0";

            // The key holds the mapped root as well as the id, so the same folder id is cached
            // separately for the private and the public tree.
            string cacheKey = "FolderS" + FolderPath + folderID;
            if (Context.Cache[cacheKey] == null)
            {
                DatabaseProviderFactory dbFactoryInstance = new DatabaseProviderFactory();
                Database db = dbFactoryInstance.CreateDefault();
                try
                {
                    DbCommand dbCommand;

                    // The provider type decides the SQL syntax. Oracle calls the function from
                    // dual; any other provider calls the SQL Server dbo function.
                    if (db.DbProviderFactory.GetType().FullName == typeof(System.Data.OracleClient.OracleClientFactory).FullName)
                    {
                        dbCommand = db.GetSqlStringCommand("select GetParentFolderRecursive(" + folderID + ") from dual");
                        // No separator is added on Oracle, whereas the SQL Server branch puts a
                        // backslash between the root and the returned path.
                        FolderPath = FolderPath + (string)(db.ExecuteScalar(dbCommand));
                    }
                    else
                    {
                        dbCommand = db.GetSqlStringCommand("select [dbo].[GetParentFolderRecursive](" + folderID + ")");
                        FolderPath = FolderPath + "\\" + (string)(db.ExecuteScalar(dbCommand));
                    }
                    // Example: with root C:\site\assets, folder 42 and "News/Local" returned on
                    // SQL Server, the result is C:\site\assets\News\Local.
                    FolderPath = FolderPath.Replace("/", "\\");
                }
                catch (Exception ex)
                {
                    throw ex;
                }

                // The finished path is stored so that later calls with the same root and id read
                // it here instead of querying.
                Context.Cache.Put(cacheKey, FolderPath);
            }
            else
            {
                FolderPath = (string)(Context.Cache[cacheKey]);
            }


            return FolderPath;
        }
        /// <summary>
        /// Gets the folder path for a folder id.
        /// </summary>
        /// <param name="folderID"></param>
        /// <returns></returns>
        public static string GetFolderPathForID(long folderID)
        {
            // This overload builds a path with no assets root. It starts with a backslash, or is
            // empty when the function returns an empty string. It uses only the SQL Server
            // function syntax and does not cache.
            string FolderPath = "";

            // Folder 0 gives "\0", the same suffix the other overload appends to its root.
            if (folderID == 0)
                return FolderPath + "\\0";

            DatabaseProviderFactory dbFactoryInstance = new DatabaseProviderFactory();
            Database db = dbFactoryInstance.CreateDefault();
            try
            {
                DbCommand dbCommand;
                dbCommand = db.GetSqlStringCommand("select [dbo].[GetParentFolderRecursive](" + folderID + ")");
                string filename = db.ExecuteScalar(dbCommand).ToString();
                if (filename != null && filename.Length > 0)
                {
                    // Example: a returned "News/Local" becomes "\News\Local".
                    FolderPath = FolderPath + "\\" + filename;
                    FolderPath = FolderPath.Replace("/", "\\");
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return FolderPath;
        }


        /// <summary>
        /// Removes the encoded teaser characters from the HTML document. This will also remove ek_teaser="true" meta tag from the document.
        /// </summary>
        /// <param name="html">The HTML text.</param>
        /// <returns></returns>
        public static string StripEncodedTeaserCharacters(string html)
        {
            // Tags arrive entity-encoded, so three passes remove them. The first pass removes
            // every complete &lt;...&gt; pair on a line. Example: "a&gt; text &lt;b&gt; more
            // &lt;i" becomes "a&gt; text  more &lt;i" here, then " text  more &lt;i" after the
            // second pass, and " text  more " after the third.
            html = Regex.Replace(html, "&lt;.*?&gt;",
            "");
            // Removes the tail of a tag cut off at the front: when the string does not begin with
            // &lt;, everything up to the first &gt; on the first line goes.
            html = Regex.Replace(html, "^(?!&lt;).*?&gt;",
                                    "");
            // Removes the head of a tag cut off at the back: everything from the first &lt; on the
            // last line to the end of the string goes.
            html = Regex.Replace(html, "&lt;(?!&gt;).*?$",
                                    "");
            return html;
        }

        public static string StripHtmlTags(string html)
        {
            // The lazy [^>]+? stops at the first >, so each tag is removed separately and
            // "<b>hi</b>" becomes "hi". An empty "<>" stays, because at least one character is
            // required between the brackets.
            html = Regex.Replace(html, "<[^>]+?>", string.Empty);
            return html;
        }

        public static string TransformSummaryToHTML(string summary)
        {
            // Turns the summary's markers into HTML: <ddd/> becomes an ellipsis entity, and text
            // in <c0>...</c0> is wrapped in strong instead.
            summary = summary.Replace("<ddd/>", "&#8230;");
            summary = summary.Replace("<c0>", "<strong>");
            summary = summary.Replace("</c0>", "</strong>");
            return summary;
        }

        /// <summary>
        /// Fixes up a file name to replace invalid characters.
        /// </summary>
        /// <param name="cacheKey"></param>
        /// <returns></returns>
        public static string FixFileName(string cacheKey)
        {
            // The parameter holds a file pattern. A key containing "*.|" comes back unchanged.
            // Otherwise a "*." pattern whose extension is not in offExts gets ".txt" added, and a
            // key with neither is returned as given.
            int match = cacheKey.IndexOf("*.|");
            if (match <= -1)
            {
                match = cacheKey.IndexOf("*.");

                if (match >= 0)
                {
                    // fileExt is taken from GetExtension, and stays empty when that call
                    // fails.
                    string fileExt = "";



                    try
                    {
                        // GetExtension looks at the whole key and returns everything from the last
                        // dot onward, so "*.pdf foo" yields ".pdf foo". If it throws, fileExt
                        // stays empty, matches no entry, and the key gets .txt.
                        fileExt = System.IO.Path.GetExtension((cacheKey)) ?? "";
                    }
                    catch { }

                    DocComparer docComparer = new DocComparer();
                    // A binary search needs the array ordered by the comparer it searches with.
                    // DocComparer reverses CompareTo, so offExts is held in descending order for
                    // both calls.
                    Array.Sort(offExts, docComparer);
                    // The extension is lowered because every entry is lower case, so ".DOC" still
                    // matches ".doc" and is left alone.
                    int bFind = Array.BinarySearch(offExts, fileExt.ToLower(), docComparer);

                    if (bFind < 0)
                    {
                        // The .txt goes before the first space after "*.", so "*.pdf foo" becomes
                        // "*.pdf.txt foo". With no space it is appended, so "*.xyz" becomes
                        // "*.xyz.txt".
                        if (cacheKey.IndexOf(" ", match) != -1)
                        {
                            cacheKey = cacheKey.Insert(cacheKey.IndexOf(" ", match), ".txt");
                        }
                        else
                        {
                            cacheKey = cacheKey + ".txt";
                        }
                    }

                    return cacheKey;
                }
                else
                {
                    return cacheKey;
                }
            }
            else
            {
                return cacheKey;
            }
        }
        internal static string GetSuggestedResultsFolderPath(HttpContext context)
        {
            string FolderPath = "";

            // Suggested results are kept in a bestbets folder under the public assets root.
            FolderPath = context.Request.MapPath("~/assets") + "\\bestbets";
            return FolderPath;
        }
        /// <summary>
        /// Builds one query string from the request's field criteria. Each field name is made from
        /// FriendlyName and XmlConfigID, and the clause depends on the field's DataType and
        /// SearchType.
        /// </summary>
        public static string MakeIndexSearchText(IndexSearchRequestData indexSearchRequestData)
        {
            string query = "";
            string IndexSearchFieldName = "";
            double OutDoubleValue;
            int OutIntValue;
            string FullIndexSearchAppend;
            bool href = false;

            if (indexSearchRequestData.IndexSearchOperator == IndexSearchType.or)
            {
                FullIndexSearchAppend = " or ";
            }
            else
            {
                FullIndexSearchAppend = " and ";
            }


            // Each new clause is appended to the whole query built so far, and the result is
            // wrapped in parentheses, so clauses nest to the left. Example with XmlConfigID 7:
            // Boolean Active "true" followed by Number Price GreaterThan "10" gives, spacing
            // aside, ((@Active_7 = 1) and @Price_7 >= 10).
            foreach (IndexSearchFieldData indexSearchFieldData in indexSearchRequestData.IndexSearchFieldList)
            {
                // The config id field is found by its XPath, ignoring case and surrounding spaces.
                // A value that is not an integer is skipped. A valid one is rewritten with the
                // invariant culture, so only digits and a sign reach the query.
                if (indexSearchFieldData.XPath.ToLower().Trim() == "/root/xmlconfigid")
                {
                    long xmlConfigIdValue;
                    if (!long.TryParse(indexSearchFieldData.Value.Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, out xmlConfigIdValue))
                    {
                        continue;
                    }
                    string xmlConfigIdText = xmlConfigIdValue.ToString(System.Globalization.CultureInfo.InvariantCulture);
                    if (query.Length > 0)
                    {
                        // Unlike the other fields, this clause is joined without wrapping the
                        // earlier query in parentheses.
                        query = query + " " + FullIndexSearchAppend + " ( @xmlconfigid = " + xmlConfigIdText + " ) ";

                    }
                    else
                    {
                        query = " ( @xmlconfigid = " + xmlConfigIdText + " ) ";
                    }
                    continue;
                }

                // Fields with an empty value add nothing to the query.
                if (indexSearchFieldData.Value.Length > 0)
                {



                    IndexSearchFieldName = "";
                    href = false;
                    // The name is "@" plus FriendlyName, then "_href" for a link or image source
                    // XPath, then "_" and the request's XmlConfigID. Example: FriendlyName Photo
                    // on an img/@src path with config 7 gives "@Photo_href_7".
                    IndexSearchFieldName = "@" + indexSearchFieldData.FriendlyName;

                    if (indexSearchFieldData.XPath.Contains("a/@href") || indexSearchFieldData.XPath.Contains("img/@src"))
                    {
                        href = true;
                    }
                    // A length above 1 means FriendlyName was not empty; a field without a
                    // FriendlyName adds no clause.
                    if (IndexSearchFieldName.Length > 1)
                    {
                        if (href) IndexSearchFieldName = IndexSearchFieldName + "_href";
                        IndexSearchFieldName = IndexSearchFieldName + "_" + indexSearchRequestData.XmlConfigID;
                        if (query.Length > 0)
                        {
                            query = query + FullIndexSearchAppend + IndexSearchFieldName;
                        }
                        else
                        {
                            query = IndexSearchFieldName;
                        }
                        switch (indexSearchFieldData.DataType)
                        {
                            case XMLDataType.Boolean:
                                // Only "true", in any case, becomes 1; every other value becomes
                                // 0.
                                if (indexSearchFieldData.Value.ToLower() == "true")
                                    query = query + " = 1 ";
                                else
                                    query = query + " = 0 ";
                                query = " ( " + query + " ) ";
                                break;
                            case XMLDataType.Date:
                                DateTime ToDate;
                                // The value is parsed with the invariant culture and written as
                                // year/month/day. GreaterThan and LessThan come out as the
                                // inclusive >= and <=.
                                if (DateTime.TryParse(indexSearchFieldData.Value, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out ToDate))
                                {
                                    var FromDate = ToDate.ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture);

                                    switch (indexSearchFieldData.SearchType)
                                    {
                                        case XMLSearchRangeType.EqualTo:
                                            query = query + " = " + FromDate;
                                            break;
                                        case XMLSearchRangeType.GreaterThan:
                                            query = query + " >= " + FromDate;
                                            break;
                                        case XMLSearchRangeType.LessThan:
                                            query = query + " <= " + FromDate;
                                            break;
                                        case XMLSearchRangeType.Between:

                                            // Between reads RangeValue as the upper bound. Both
                                            // bounds are inclusive, and the field name is repeated
                                            // for the second comparison.
                                            if (DateTime.TryParse(indexSearchFieldData.RangeValue, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out ToDate))
                                            {

                                                var ToDateFormatted = ToDate.ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture);
                                                query = query + "  >= " + FromDate;
                                                query = query + " and " + IndexSearchFieldName + " <= " + ToDateFormatted;
                                            }


                                            break;
                                    }
                                    query = " ( " + query + " ) ";
                                }
                                break;
                            case XMLDataType.Multiselection:
                            case XMLDataType.Selection:
                                // The values are comma separated, and each becomes an alternative
                                // for the same field: the first directly after the field name, the
                                // rest as "or @field value". Example: "red,blue" on @Color_7 gives
                                // @Color_7 red or @Color_7 blue inside parentheses.
                                string[] multiSelectionValues = indexSearchFieldData.Value.Split(new char[] { ',' });
                                for (int j = 0; j < multiSelectionValues.Length; j++)
                                {
                                    // Angle brackets are entity-encoded and ? becomes _ before the
                                    // quoting check below.
                                    multiSelectionValues[j] = multiSelectionValues[j].Replace("<", "&lt;");
                                    multiSelectionValues[j] = multiSelectionValues[j].Replace(">", "&gt;");

                                    multiSelectionValues[j] = multiSelectionValues[j].Replace("?", "_");

                                    // A value is put in double quotes if it holds any of the
                                    // listed punctuation, or the letters and, or, or not anywhere,
                                    // in any case. A value such as "Oregon" is therefore quoted
                                    // too.
                                    if (multiSelectionValues[j].Contains("@") || multiSelectionValues[j].Contains("#") || multiSelectionValues[j].Contains("%") || multiSelectionValues[j].Contains("^") || multiSelectionValues[j].Contains("(") || multiSelectionValues[j].Contains(")") || multiSelectionValues[j].Contains("&") || multiSelectionValues[j].Contains("~") || multiSelectionValues[j].Contains("$") || multiSelectionValues[j].Contains("=") || multiSelectionValues[j].ToLower().Contains("and") || multiSelectionValues[j].ToLower().Contains("or") || multiSelectionValues[j].ToLower().Contains("not"))
                                    {
                                        multiSelectionValues[j] = "\"" + multiSelectionValues[j] + "\"";
                                    }
                                    // Values the provider reports as noise words are changed: a
                                    // single ASCII letter is doubled, so "a" becomes "aa", and
                                    // anything else gets the "iek" prefix.
                                    if (Manager.Provider.IsIndexSearchNoiseWord(multiSelectionValues[j]))
                                    {
                                        if (multiSelectionValues[j].Length == 1)
                                        {
                                            if ((multiSelectionValues[j][0] >= 'A' && multiSelectionValues[j][0] <= 'Z') || (multiSelectionValues[j][0] >= 'a' && multiSelectionValues[j][0] <= 'z'))
                                            {
                                                multiSelectionValues[j] = multiSelectionValues[j] + multiSelectionValues[j];
                                            }
                                            else
                                            {
                                                multiSelectionValues[j] = "iek" + multiSelectionValues[j];
                                            }
                                        }
                                        else
                                        {
                                            multiSelectionValues[j] = "iek" + multiSelectionValues[j];
                                        }
                                    }
                                    if (j == 0) query = query + " " + multiSelectionValues[j];
                                    else query = query + " or " + IndexSearchFieldName + " " + multiSelectionValues[j] + " ";
                                }
                                query = " ( " + query + " ) ";
                                break;
                            case XMLDataType.Number:
                                {

                                    string OutValue = "";
                                    string OutValue2 = "";
                                    // A dot selects double parsing, and any other value is parsed
                                    // as int. Both use the current culture and are written back
                                    // with ToString, so "10.50" becomes "10.5" where the dot is
                                    // the decimal separator. A whole number outside the int range,
                                    // or text that does not parse, leaves OutValue empty, and no
                                    // comparison is added.
                                    if (indexSearchFieldData.Value.Contains("."))
                                    {

                                        if (double.TryParse(indexSearchFieldData.Value, out OutDoubleValue))
                                        {
                                            OutValue = OutDoubleValue.ToString();
                                        }
                                    }
                                    else
                                    {
                                        if (int.TryParse(indexSearchFieldData.Value, out OutIntValue))
                                        {
                                            OutValue = OutIntValue.ToString();
                                        }
                                    }
                                    if (OutValue.Length > 0)
                                    {
                                        switch (indexSearchFieldData.SearchType)
                                        {
                                            case XMLSearchRangeType.EqualTo:
                                                query = query + " = " + OutValue;
                                                break;
                                            case XMLSearchRangeType.GreaterThan:
                                                query = query + " >= " + OutValue;
                                                break;
                                            case XMLSearchRangeType.LessThan:
                                                query = query + " <= " + OutValue;
                                                break;
                                            case XMLSearchRangeType.Between:
                                                // RangeValue is parsed the same way. The Between
                                                // clause is written only when it parses, and both
                                                // bounds are inclusive.
                                                if (indexSearchFieldData.RangeValue.Contains("."))
                                                {

                                                    if (double.TryParse(indexSearchFieldData.RangeValue, out OutDoubleValue))
                                                    {
                                                        OutValue2 = OutDoubleValue.ToString();
                                                    }
                                                }
                                                else
                                                {
                                                    if (int.TryParse(indexSearchFieldData.RangeValue, out OutIntValue))
                                                    {
                                                        OutValue2 = OutIntValue.ToString();
                                                    }
                                                }
                                                if (OutValue2.Length > 0)
                                                {
                                                    query = query + "  >= " + OutValue;
                                                    query = query + " and " + IndexSearchFieldName + " <= " + OutValue2;
                                                }
                                                break;
                                        }
                                        query = " ( " + query + " ) ";
                                    }
                                    break;
                                }
                            default:
                                // Every other data type, String included, is handled as text.
                                // Unlike the selection case, the escaped value is written back to
                                // indexSearchFieldData.Value, so the caller's field data is
                                // changed.
                                bool inQuot = false;

                                indexSearchFieldData.Value = indexSearchFieldData.Value.Replace("<", "&lt;");
                                indexSearchFieldData.Value = indexSearchFieldData.Value.Replace(">", "&gt;");
                                indexSearchFieldData.Value = indexSearchFieldData.Value.Replace("?", "_");

                                // The quoting rule is the same as for selections. inQuot records
                                // it so that Contains adds no wildcard to a quoted phrase.
                                if (indexSearchFieldData.Value.Contains("@") || indexSearchFieldData.Value.Contains("#") || indexSearchFieldData.Value.Contains("%") || indexSearchFieldData.Value.Contains("^") || indexSearchFieldData.Value.Contains("(") || indexSearchFieldData.Value.Contains(")") || indexSearchFieldData.Value.Contains("&") || indexSearchFieldData.Value.Contains("~") || indexSearchFieldData.Value.Contains("$") || indexSearchFieldData.Value.Contains("=") || indexSearchFieldData.Value.ToLower().Contains("and") || indexSearchFieldData.Value.ToLower().Contains("or") || indexSearchFieldData.Value.ToLower().Contains("not"))
                                {
                                    indexSearchFieldData.Value = "\"" + indexSearchFieldData.Value + "\"";
                                    inQuot = true;
                                }
                                // A single character is padded as in the selection case, but
                                // without the noise-word check: "x" becomes "xx" and "5" becomes
                                // "iek5".
                                if (indexSearchFieldData.Value.Length == 1)
                                {
                                    if ((indexSearchFieldData.Value[0] >= 'A' && indexSearchFieldData.Value[0] <= 'Z') || (indexSearchFieldData.Value[0] >= 'a' && indexSearchFieldData.Value[0] <= 'z'))
                                    {
                                        indexSearchFieldData.Value = indexSearchFieldData.Value + indexSearchFieldData.Value;
                                    }
                                    else
                                    {
                                        indexSearchFieldData.Value = "iek" + indexSearchFieldData.Value;
                                    }
                                }

                                switch (indexSearchFieldData.SearchType)
                                {
                                    // For Contains, an unquoted value gets a trailing * for a
                                    // prefix match, so "blue" gives "@Color_7 blue*". ExactPhrase
                                    // appends the value unchanged.
                                    case XMLSearchRangeType.Contains:
                                        if (inQuot)
                                        {
                                            query = query + " " + indexSearchFieldData.Value;
                                        }
                                        else if (indexSearchFieldData.Value.Length == 1)
                                        {
                                            query = query + " " + indexSearchFieldData.Value + "* or +" + indexSearchFieldData.Value + "*";
                                        }
                                        else
                                        {
                                            query = query + " " + indexSearchFieldData.Value + "*";
                                        }
                                        break;
                                    case XMLSearchRangeType.ExactPhrase:
                                        query = query + " " + indexSearchFieldData.Value;
                                        break;
                                }
                                query = " ( " + query + " ) ";
                                break;
                        }
                    }
                }
            }
            // An empty field list, or one whose fields were all empty or skipped, returns an empty
            // string.
            return query;
        }
        internal static string GetFolderPathForUsers(HttpContext context)
        {
            string FolderPath = "";
            FolderPath = context.Request.MapPath("~/assets") + "\\users";
            return FolderPath;
        }
        internal static string GetFolderPathForUserGroups(HttpContext context)
        {
            string FolderPath = "";
            // Community group folders are kept under assets\communitygroups.
            FolderPath = context.Request.MapPath("~/assets") + "\\communitygroups";
            return FolderPath;
        }

        /// <summary>
        /// Parses a table of Category Searches into a taxonomy tree to allow the user to pick
        /// in the advanced search interface
        /// </summary>
        /// <param name="table">The table.</param>
        /// <returns></returns>
        public static string[] MakeCategorySearchResponseData(DataTable table)
        {
            // This overload treats the table as a content search, so a row needs a positive
            // ContentLanguage and each category's visibility is checked.
            return MakeCategorySearchResponseData(table, false);
        }
        public static string[] MakeCategorySearchResponseData(DataTable table, bool isUserSearch)
        {
            // taxList stays sorted and free of exact duplicates through binary-search insertion.
            // htTaxonomyCheck caches one visibility answer per lower-cased path and language, for
            // the length of this call only.
            List<string> taxList = new List<string>();

            String TaxCategoryList = "";
            string[] split_chars = { "#E#" };
            string[] taxTemp;
            // Matches system categories, such as \12\favorites or \3\groups, under a numeric
            // segment; these are never returned.
            string userTaxFilterPattern = @"^[\\][0-9]+[\\](?:favorites|friends|selectedfriends|photos|workspace|groups)";
            System.Collections.Hashtable htTaxonomyCheck = new System.Collections.Hashtable();
            int Language = 0;
            bool boolTaxonomyLanguageEnabled = false;
            if (table != null && table.Rows.Count > 0)
            {
                for (int i = 0; i <= table.Rows.Count - 1; i++)
                {
                    // Rows with a NULL TaxCategory are skipped. If ContentLanguage does not parse
                    // as an integer, Language becomes 0 and the row counts only in a user search.
                    if (!Convert.IsDBNull(table.Rows[i]["TaxCategory"]))
                    {
                        TaxCategoryList = (string)(table.Rows[i]["TaxCategory"]);

                        Int32.TryParse(table.Rows[i]["ContentLanguage"].ToString(), out Language);

                        // users have no language
                        if (Language > 0 || isUserSearch)
                        {
                            // A row's categories are joined by "#E#". Empty pieces are dropped
                            // here, and pieces that are blank after trimming, or exactly "><", are
                            // skipped below.
                            taxTemp = TaxCategoryList.Split(split_chars, StringSplitOptions.RemoveEmptyEntries);
                            foreach (string tax in taxTemp)
                            {
                                String taxTempItem = tax;
                                if (taxTempItem.Trim() != "" & taxTempItem.Trim() != "><")
                                {
                                    taxTempItem = taxTempItem.Replace("#E#", "");
                                    // check to see if its a system tax category
                                    if (!Regex.IsMatch(taxTempItem.Trim(), userTaxFilterPattern, RegexOptions.IgnoreCase))
                                    {
                                        boolTaxonomyLanguageEnabled = false;
                                        if (!isUserSearch)
                                        {
                                            // In a content search, visibility comes from the cache
                                            // when present. Otherwise one database call through
                                            // IsTaxonomyLanguageEnabled decides it, and the answer
                                            // is cached under the trimmed lower-case path plus "_"
                                            // and the language, such as "\sports_1".
                                            if (htTaxonomyCheck.ContainsKey(taxTempItem.Trim().ToLower() + "_" + Language.ToString()))
                                            {

                                                if ((bool)htTaxonomyCheck[taxTempItem.Trim().ToLower() + "_" + Language.ToString()])
                                                {
                                                    boolTaxonomyLanguageEnabled = true;
                                                }
                                            }
                                            else
                                            {
                                                if (IsTaxonomyLanguageEnabled(taxTempItem.Trim().ToLower(), Language))
                                                    boolTaxonomyLanguageEnabled = true;
                                                htTaxonomyCheck.Add(taxTempItem.Trim().ToLower() + "_" + Language.ToString(), boolTaxonomyLanguageEnabled);

                                            }
                                        }
                                        // User searches skip the visibility check and keep every
                                        // category that is not a system category.
                                        if (boolTaxonomyLanguageEnabled || isUserSearch || isUserSearch == true)
                                        {
                                            // When the item is absent, BinarySearch returns the
                                            // bitwise complement of the insertion point, and Match
                                            // ^ -1 undoes it. With ["\A", "\C"], "\B" returns -2,
                                            // which gives index 1. This duplicate check is exact
                                            // and case-sensitive, whereas the cache key is trimmed
                                            // and lower-cased.
                                            int Match = taxList.BinarySearch(taxTempItem);
                                            if (Match < 0)
                                            {
                                                Match = Match ^ -1;
                                                taxList.Insert(Match, taxTempItem);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }


            return taxList.ToArray();

        }

        /// <summary>
        /// Reads the visible flag for one path and language with parameterized values. When no row
        /// matches, ExecuteScalar returns null, and Convert.ToBoolean turns that into false.
        /// </summary>
        public static bool IsTaxonomyLanguageEnabled(string taxonomyPath, int language)
        {
            bool response = false;
            DatabaseProviderFactory dbFactoryInstance = new DatabaseProviderFactory();
            Database db = dbFactoryInstance.CreateDefault();
            try
            {
                DbCommand dbCommand;

                dbCommand = db.GetSqlStringCommand("select visible from taxonomy_tbl where taxonomy_path=@taxonomy_path and taxonomy_language_id = @taxonomy_language_id");
                db.AddInParameter(dbCommand, "taxonomy_path", DbType.String, taxonomyPath);
                db.AddInParameter(dbCommand, "taxonomy_language_id", DbType.Int32, language);

                response = Convert.ToBoolean(db.ExecuteScalar(dbCommand));
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return response;

        }


        /// <summary>
        /// Converts the tax category search results data to an XML document for client
        /// side (JS) processing
        /// </summary>
        /// <param name="TaxCategories">An array of tax categories.</param>
        /// <param name="selectedCategories">The selected categories to display as checked.</param>
        /// <returns></returns>
        public static string GetTaxonomyTreeXml(string[] TaxCategories, string selectedCategories)
        {
            string ReturnXml = "";
            try
            {
                // Null or empty input returns an empty string without building a document.
                if (TaxCategories != null && TaxCategories.Length > 0)
                {
                    // id is shared across the whole tree, so items are numbered in the order they
                    // are created, starting at 1. The root keeps id 0.
                    int id = 1;
                    XmlDocument docTree;
                    docTree = new XmlDocument();
                    docTree.AppendChild(docTree.CreateXmlDeclaration("1.0", "utf-8", null));
                    XmlElement root = docTree.CreateElement("tree");
                    root.SetAttribute("id", "0");
                    docTree.AppendChild(root);
                    string s = "";
                    for (int x = 0; x < TaxCategories.Length; x++)
                    {
                        s = TaxCategories[x];
                        char[] split_chars = {
												   '\\'
											   };
                        // Each path is split on backslashes and walked from the root, reusing an
                        // existing child with the same trimmed text so shared prefixes merge.
                        // Example: "\Sports\Soccer" and "\Sports\Golf" give Sports (id 1, path
                        // \Sports) holding Soccer (id 2) and Golf (id 3, path \Sports\Golf).
                        string[] cats = s.Split(split_chars);
                        string path = "";
                        XmlElement el = docTree.DocumentElement;
                        foreach (string category in cats)
                        {
                            if (category.Trim().Length > 0)
                            {
                                if ((((XmlElement)el.SelectSingleNode("item[@text=\"" + category.Trim() + "\"]")) == null))
                                {
                                    XmlElement item = docTree.CreateElement("item");
                                    item.SetAttribute("text", category.Trim());
                                    item.SetAttribute("id", id.ToString());
                                    id++;
                                    item.SetAttribute("child", "0");
                                    item.SetAttribute("call", "true");
                                    item.SetAttribute("path", path + "\\" + category.Trim());
                                    el.AppendChild(item);
                                    // A parent item is marked child="1" once it gains a child; the
                                    // root, with id 0, is not marked. New items start at
                                    // child="0".
                                    if (el.GetAttribute("id") != "0") el.SetAttribute("child", "1");
                                }
                                el = (XmlElement)el.SelectSingleNode("item[@text=\"" + category.Trim() + "\"]");
                                // path gathers the text of every node walked so far, so the next
                                // new item records its full backslash path.
                                if (el.Attributes["text"] != null && el.Attributes["text"].Value.Length > 0) path = path + "\\" + el.Attributes["text"].Value;
                            }
                        }
                    }

                    // Selected categories are comma-separated paths. Each one is walked from the
                    // root, and its deepest node is marked checked only if every non-empty segment
                    // is found; a missing segment leaves selectedTax null, so nothing is marked.
                    if (selectedCategories != null && selectedCategories.Length > 0)
                    {
                        string[] selectedCats = selectedCategories.Split(new char[] { ',' });
                        if (selectedCats != null)
                        {
                            for (int i = 0; i < selectedCats.Length; i++)
                            {
                                string[] cat = selectedCats[i].Split(new char[] { '\\' });
                                if (cat != null)
                                {
                                    XmlElement el = root;
                                    XmlElement selectedTax = null;
                                    for (int j = 0; j < cat.Length; j++)
                                    {
                                        if (cat[j].Trim().Length > 0)
                                        {
                                            selectedTax = (XmlElement)el.SelectSingleNode("item[@text=\"" + cat[j].Trim() + "\"]");
                                            if (selectedTax == null) break;
                                            el = selectedTax;
                                        }
                                    }
                                    if (selectedTax != null) selectedTax.SetAttribute("checked", "true");
                                }
                            }
                        }
                    }
                    ReturnXml = docTree.OuterXml;
                }
                else
                {
                    ReturnXml = String.Empty;
                }
            }
            catch (Exception ex)
            {
                // Any exception, such as one from an XPath built from category text, is logged as
                // a warning. The method then returns an empty string, because ReturnXml is set
                // only after the tree is finished.
                Jallavik.Cms.WebSearch.Provider.logWarningEvent(ex.Message);
            }
            return ReturnXml;
        }
        private static string NormalizeXml(string input)
        {
            for (int i = 0; i < input.Length; i++)
            {
                if (input[i] == char.Parse("&"))
                {
                    string strMatchTest = "";
                    string strMatchTest2 = "";
                    string strMatchTest3 = "";
                    if (i + 6 <= input.Length)
                    {
                        strMatchTest = input.Substring(i, 6);
                    }
                    if (i + 5 <= input.Length)
                    {
                        strMatchTest2 = input.Substring(i, 5);
                    }
                    if (i + 4 <= input.Length)
                    {
                        strMatchTest3 = input.Substring(i, 4);
                    }
                    if ((strMatchTest2 != "&amp;") &&
                        (strMatchTest != "&quot;") &&
                        (strMatchTest != "&apos;") &&
                        (strMatchTest3 != "&lt;") &&
                        (strMatchTest3 != "&gt;") &&
                        (strMatchTest2 != "&#39;")
                        )
                    {
                        input = input.Insert(i + 1, "amp;");
                        i = i + 4;
                    }
                }
            }
            input = input.Replace("<", "&lt;");
            input = input.Replace(">", "&gt;");
            input = input.Replace("\"", "&quot;");
            input = input.Replace("'", "&#39;");
            return input;
        }
    }

    public class DocComparer : IComparer<string>
    {
        #region IComparer Members

        /// <summary>
        /// Compares y to x, which reverses the usual string order, so sorting with this comparer
        /// gives descending order. FixFileName uses it for both the sort and the binary search of
        /// offExts, keeping the two consistent.
        /// </summary>
        public int Compare(string x, string y)
        {
            return y.CompareTo(x);
        }

        #endregion
    }
}
