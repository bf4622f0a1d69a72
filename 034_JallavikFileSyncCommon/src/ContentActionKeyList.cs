/*
 * Builds a list of ContentActionKey objects from a work-queue data reader, merging in site
 * settings passed by the caller. Each row is mapped by column position, then compared with the
 * keys already in the list; a row matching an earlier one on content, language, action and asset
 * id is not added, and the stored procedure update_worktobedone is called for its action id
 * instead. The reader is always closed when the constructor ends, whether reading succeeded or
 * not.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Xml.Serialization;
using Microsoft.Practices.EnterpriseLibrary.Data;
using System.Data.Common;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    public class ContentActionKeyList : List<ContentActionKey>
    {
        public ContentActionKeyList()
        {
        }

        public ContentActionKeyList(int capacity)
            : base(capacity)
        {
        }

        /// <summary>
        /// A null collection yields an empty list rather than the ArgumentNullException that
        /// List&lt;T&gt; would throw.
        /// </summary>
        public ContentActionKeyList(IEnumerable<ContentActionKey> collection)
            : base(collection ?? new ContentActionKey[0])
        {

        }

        /// <summary>
        /// Columns are read by index: 0 content id, 1 language, 2 action id, 3 action code, 4
        /// status, 5 priority, 6 server id, 7 asset id, 8 content type, 9 folder id, 10 modified
        /// date; only columns 0, 1, 7, 8 and 9 are checked for NULL.
        /// </summary>
        public ContentActionKeyList(IDataReader dataReader, string physicalPath, string database, string assetLoc, string privateAssetLoc, string smtpserver, int smtpport, string smtpusername, string smtppassword, string webconfigsitepath)
        {
            try
            {
                while (dataReader.Read())
                {
                    ContentActionKey k = new ContentActionKey();
                    // Should be -1 by default
                    if (!dataReader.IsDBNull(0))
                    {
                        k.ContentID = dataReader.GetInt64(0);
                    }

                    // Should be -1 by default
                    if (!dataReader.IsDBNull(1))
                    {
                        k.ContentLanguage = dataReader.GetInt32(1);
                    }

                    k.ActionID = dataReader.GetInt32(2);
                    k.PerformAction = (Jallavik.ASM.AssetConfig.ActionToPerform)dataReader.GetInt32(3);

                    k.ActionStatus = dataReader.GetString(4);
                    k.ActionPriority = dataReader.GetInt32(5);
                    k.ServerID = dataReader.GetString(6);

                    if (!dataReader.IsDBNull(7))
                    {
                        k.AssetID = dataReader.GetString(7);
                    }

                    if (!dataReader.IsDBNull(8))
                    {
                        k.ContentType = dataReader.GetInt32(8);
                    }

                    k.PhysicalPath = physicalPath;
                    k.AssetLocation = assetLoc;
                    k.PrivateAssetLocation = privateAssetLoc;
                    k.SMTPServer = smtpserver;
                    k.SMTPPort = smtpport;
                    k.SMTPUsername = smtpusername;
                    k.SMTPPassword = smtppassword;
                    k.WebConfigSitePath = webconfigsitepath;
                    k.Database = database;

                    if (!dataReader.IsDBNull(9))
                    {
                        k.FolderId = dataReader.GetInt64(9);
                    }

                    k.DateModified = dataReader.GetDateTime(10);
                    // Example: two rows for content 42, language 1033 and the same action, both
                    // with a NULL asset id, match because null equals null for strings, so the
                    // second row's action id goes to update_worktobedone and the list keeps one
                    // key.
                    if (!CheckIfAlreadyExistsAndDelete(k, database))
                    {
                        this.Add(k);
                    }
                    else
                    {
                        // Any failure of this database call is swallowed, so the loop moves on to
                        // the next row.
                        try
                        {
                            DatabaseProviderFactory factory = new DatabaseProviderFactory();
                            Database db = factory.Create(database);
                            DbCommand updcmd = db.GetStoredProcCommand("update_worktobedone");
                            db.AddInParameter(updcmd, "inAction_id", DbType.Int32, k.ActionID);
                            db.AddInParameter(updcmd, "inFailed_message", DbType.String, "");
                            db.AddInParameter(updcmd, "inFailed", DbType.Int32, 0);
                            db.ExecuteNonQuery(updcmd);
                        }
                        catch
                        {

                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // The catch sits outside the loop, so one bad row ends reading; keys added before
                // it stay in the list.
                ConsoleWriter.WriteLine(ex, dataReader, physicalPath, database, assetLoc, privateAssetLoc, smtpserver, smtpport, smtpusername, webconfigsitepath);
            }
            finally
            {
                dataReader.Close();
                dataReader = null;
            }
        }

        /// <summary>
        /// Scans the whole list on every call and returns true at the first key matching on all
        /// four fields, so filling n rows costs up to n squared comparisons.
        /// </summary>
        private bool CheckIfAlreadyExistsAndDelete(ContentActionKey actionKey, string database)
        {
            // Checks for adds, updates, deletes and cancels.
            for (int i = 0; i < this.Count; i++)
            {
                ContentActionKey keyInList = this[i];
                if (keyInList.ContentID == actionKey.ContentID &&
                    keyInList.ContentLanguage == actionKey.ContentLanguage &&
                    keyInList.PerformAction == actionKey.PerformAction &&
                    keyInList.AssetID == actionKey.AssetID)
                {
                    return true;
                }
                
            } 
                
            return false;
        }

        private static char[] idLangSep = new char[] { '_' };
    }
}
