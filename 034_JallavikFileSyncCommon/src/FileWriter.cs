/*
 * Writes a byte array to a file, either creating a new file or appending to an existing one,
 * flushing before the stream closes even if the write throws.
 */
using System.Linq;
using System.IO;

namespace Jallavik.FileSync.Common
{
    public static class FileWriter
    {
        public static void CreateBinaryFile(string fullFileName, byte[] contents)
        {
            // FileMode.CreateNew makes this throw if the file already exists, so it never
            // overwrites.
            using (FileStream fs = new FileStream(fullFileName, FileMode.CreateNew, 
                FileAccess.Write, FileShare.ReadWrite))
            {
                try 
                {
                    fs.Write(contents, 0, contents.Length);
                }
                finally 
                {
                    fs.Flush();
                    fs.Close();
                }
            }
        }

        public static void AppendToBinaryFile(string fullFileName, byte[] contents)
        {
            // FileMode.Append creates the file when it is missing and places every write at its
            // end.
            using (FileStream fs = new FileStream(fullFileName, FileMode.Append,
                FileAccess.Write, FileShare.ReadWrite))
            {
                try
                {
                    fs.Write(contents, 0, contents.Length);
                }
                finally
                {
                    fs.Flush();
                    fs.Close();
                }
            }
        }
    }
}
