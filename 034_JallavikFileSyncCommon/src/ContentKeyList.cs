/*
 * Reads content id and language pairs from a data reader into ContentKey objects and closes the
 * reader when done.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Xml.Serialization;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    public class ContentKeyList : List<ContentKey>
    {
        public ContentKeyList()
        { }

        public ContentKeyList(IEnumerable<ContentKey> collection)
            : base(collection)
        { }

        public ContentKeyList(int capacity)
            : base(capacity)
        { }

        public ContentKeyList(IDataReader reader)
        {
            try 
            {
                while (reader.Read())
                {
                    ContentKey ck = new ContentKey();
                    // Unboxing needs the exact boxed type, so a NULL or a column not typed long
                    // and int throws, which the catch logs and which ends the loop with earlier
                    // rows kept.
                    ck.ContentID = (long)reader[0];
                    ck.ContentLanguage = (int)reader[1];
                    this.Add(ck);
                }
            } 
            catch(Exception ex) 
            {
                ConsoleWriter.WriteLine(ex);
            }
            finally 
            {
                reader.Close();
            }
        }
    }
}
