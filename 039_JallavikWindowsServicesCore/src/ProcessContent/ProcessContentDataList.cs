/*
 * Groups content rows by their action timestamp: each dictionary key is a distinct DateTime, and
 * its value lists every item due at that moment. The reader-based constructor fills the groups
 * from a query result, and ToDisplayString renders them for debug logs.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Text;
using Jallavik.FileSync.Common;

namespace Jallavik.WindowsServices.Core.ProcessContent
{
    [Serializable]
    public class ProcessContentDataList : Dictionary<DateTime, List<ProcessContentData>>
    {
        public ProcessContentDataList()
            : base()
        {
        }
        public ProcessContentDataList(int capacity)
            : base(capacity)
        {
        }

        /// <summary>
        /// Writes one entry per group, such as "[DT=&lt;date and time&gt; &lt;long time&gt;{CID=5,
        /// CL=2|CID=6, CL=2|}], ". An empty dictionary gives an empty string, and items whose
        /// ContentData is null are left out.
        /// </summary>
        public string ToDisplayString()
        {
            StringBuilder sb = new StringBuilder();

            if (Count > 0)
            {
                foreach (KeyValuePair<DateTime, List<ProcessContentData>> pair in this)
                {
                    sb.Append("[");
                    sb.Append("DT=" + pair.Key.ToString() + " " + pair.Key.ToLongTimeString());
                    sb.Append("{");
                    if ((pair.Value != null) && (pair.Value.Count > 0))
                    {
                        for (int iList = 0; iList < pair.Value.Count; iList++)
                        {
                            if (pair.Value[iList].ContentData != null)
                            {
                                sb.Append("CID=" + pair.Value[iList].ContentData.ContentID.ToString() + ", CL=" + pair.Value[iList].ContentData.ContentLanguage.ToString() + "|");
                            }
                        }
                    }
                    sb.Append("}");
                    sb.Append("], ");
                }
            }

            return sb.ToString();
        }


        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="reader">Will be closed after read completion</param>
        public ProcessContentDataList(IDataReader reader, string sitePath, bool convertToUtc = true)
            : base()
        {
            try
            {
                // Columns are read by position. Column 0 must hold a boxed long, column 1 an int
                // and column 2 a DateTime, because unboxing needs the exact type; any other type,
                // or DBNull, throws InvalidCastException.
                while (reader.Read())
                {
                    ProcessContentData contentData = new ProcessContentData();
                    contentData.ContentData.ContentID = (long)reader[0];
                    contentData.ContentData.ContentLanguage = (int)reader[1];
                    // With convertToUtc true, the value goes through ToUniversalTime, which treats
                    // an Unspecified kind as local time; otherwise the value is kept as read.
                    contentData.GoLiveDate = convertToUtc ? ((DateTime)reader[2]).ToUniversalTime() : (DateTime)reader[2];
                    contentData.SitePath = sitePath;

                    List<ProcessContentData> contentList;

                    // Rows that share a timestamp join one list and are later handed to the action
                    // together. A new key starts its list with its first item, so no list is ever
                    // empty.
                    if (this.ContainsKey(contentData.GoLiveDate))
                    {
                        contentList = this[contentData.GoLiveDate];
                        contentList.Add(contentData);
                    }
                    else
                    {
                        contentList = new List<ProcessContentData>(1);
                        contentList.Add(contentData);
                        this.Add(contentData.GoLiveDate, contentList);
                    }
                }
            }
            catch (Exception ex)
            {
                // Read errors are logged and swallowed, so the object keeps the groups read so far
                // and the caller cannot tell that reading stopped early.
                ConsoleWriter.WriteLine(ex, sitePath);
            }
            finally
            {
                // The reader is always closed here, so callers cannot read from it afterwards.
                reader.Close();
            }
        }
    }
}
