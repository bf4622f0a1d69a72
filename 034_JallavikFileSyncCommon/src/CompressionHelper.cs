/*
 * Gzip-compresses strings into byte arrays and files into sibling .gz files, keeping the
 * compressed form only when it is smaller than the input, and reverses both. CompressionOutput
 * carries the result, and its Compressed flag says whether Output or FileName holds gzip data or
 * the original. Callers must pass that flag back to DeCompressBytesToString, which returns the
 * bytes as UTF-8 text without decompressing when the flag is false. A failure while compressing a
 * string falls back to the raw bytes, CompressFile swallows its errors, and DecompressFile logs
 * its errors; DeCompressBytesToString lets its errors propagate.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Text;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Holds the result of one compression attempt; only CompressFile sets FileName.
    /// </summary>
    public class CompressionOutput
        {public bool Compressed { get; set; }
         public string FileName { get; set; }
         public byte[] Output { get; set; }}
    public static class CompressionHelper
       {
            /// <summary>
            /// Example: a 10-byte string usually grows with gzip's header and trailer, so it comes
            /// back uncompressed as its 10 UTF-8 bytes, while a long repetitive string comes back
            /// gzipped.
            /// </summary>
            public static CompressionOutput CompressStringToBytes(string largeString)
                   {
                         byte[] raw = Encoding.UTF8.GetBytes(largeString);
                         CompressionOutput output = new CompressionOutput();
                         using (MemoryStream memory = new MemoryStream())
                           {
                             try
                                  {
                                     // The GZipStream must be closed before memory.ToArray below,
                                     // because closing writes the final block and trailer; reading
                                     // earlier would capture an incomplete stream.
                                     using (GZipStream gzip = new GZipStream(memory,CompressionMode.Compress))
                                        {
                                            try
                                               {
                                                gzip.Write(raw, 0, raw.Length);
                                               }
                                            finally
                                               {
                                               gzip.Flush();
                                               gzip.Close();
                                               }   
                                         }
                                        byte[] compressed;
                                        try
                                            {
                                              // ToArray still works after the GZipStream has
                                              // closed the MemoryStream it wraps, which it does by
                                              // default.
                                              compressed = memory.ToArray();
                                            }
                                        finally
                                            {
                                            memory.Flush();
                                            memory.Close();
                                            }

                                        // A tie counts as no gain, so equal lengths keep the raw
                                        // bytes.
                                        if (compressed.Length < raw.Length)
                                          {
                                            output.Compressed = true;
                                            output.Output = compressed;
                                           }
                                         else
                                           {
                                             output.Compressed = false;
                                             output.Output = raw;
                                           }
                                        return output;
                                   }
                              catch(Exception ex)
                                   {
                                    // If anything fails during compression, the raw UTF-8 bytes
                                    // are returned with Compressed false, so callers still get
                                    // output they can decode.
                                    ConsoleWriter.WriteLine(ex, largeString);
                                    output.Compressed = false;
                                    output.Output = raw;
                                    return output;
                                    }
                            finally
                                  {
                                    if (memory != null)
                                    {
                                    memory.Dispose();
                                    }
                                  }

                         }

                }

    /// <summary>
    /// Expects bytes made by CompressStringToBytes together with the Compressed flag it returned.
    /// </summary>
    public static string DeCompressBytesToString(byte[] smallByteArray, bool compressed)
            {
                   if (!compressed)
                      {
                        return Encoding.UTF8.GetString(smallByteArray);
                    }
                    byte[] rv = null;
                    using (MemoryStream memory = new MemoryStream(smallByteArray))
                         {

                            byte[] bytesizebytes = new byte[4];
                            // A gzip stream ends with the uncompressed length stored in 4 bytes,
                            // so the last 4 bytes size the buffer; BitConverter reads them in the
                            // machine's byte order. The position then goes back to 0 so the
                            // GZipStream starts at the header.
                            memory.Position = memory.Length - 4;
                            memory.Read(bytesizebytes, 0, 4);
                            memory.Position = 0;
                            int bytesize = BitConverter.ToInt32(bytesizebytes, 0);
                            int bufferRead = 0;
                            // Each read takes up to 100 bytes at offset bufferRead, so the buffer
                            // needs 100 bytes of room past the expected size for the final read
                            // that returns 0. Example: a size of 250 gives 351 bytes; reads land
                            // at 0, 100 and 200 (getting 50 bytes), and the read at 250 fits
                            // within 351, returns 0 and ends the loop.
                            int bufferLen = bytesize + 101;
                            byte[] buffer = new byte[bufferLen];
                            int count = 0;
                            int totalCount = 0;
                            try
                              {
                                 using (GZipStream gzip = new GZipStream(memory, CompressionMode.Decompress))
                                   {
                                        try
                                           {
                                             while ((count = gzip.Read(buffer, bufferRead, 100)) != 0)
                                                  {
                                                   bufferRead += count;
                                                   totalCount += count;
                                                   }
                                            }
                                         finally
                                           {
                                            gzip.Flush();
                                            gzip.Close();
                                            gzip.Dispose();
                                            }

                                 }

                          }
                        finally
                              {
                                    memory.Flush();
                                    memory.Close();
                                    memory.Dispose();
                              }
                    // Only the bytes actually read are copied out, which drops the spare room at
                    // the end of the buffer.
                    rv = new byte[totalCount];
                    Array.ConstrainedCopy(buffer, 0, rv, 0, totalCount);
                }

            return Encoding.UTF8.GetString(rv);

        }
        /// <summary>
        /// Writes a uniquely named .gz file next to the source, keeps it only if it is smaller, and
        /// otherwise reports the original path.
        /// </summary>
        public static CompressionOutput CompressFile(FileInfo fi)
             {
              CompressionOutput output = new CompressionOutput();
              // These defaults make the catch path report the original file as uncompressed.
              output.Compressed = false;
              output.FileName = fi.FullName;
              string _dest_name = null;
              try
              {
                    // A new Guid, with its dashes turned into underscores, keeps two calls on the
                    // same file from writing to the same output name. Example: a.txt becomes
                    // a.txt_ followed by the Guid and .gz.
                    _dest_name = fi.FullName + "_" + Guid.NewGuid().ToString().Replace("-","_") + ".gz"; 
                    // FileShare.ReadWrite allows the source to be opened even while other handles
                    // are reading or writing it.
                    using (FileStream inFile = new FileStream(fi.FullName , FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                    {
                        // Prevent compressing already compressed files.
                        if (fi.Extension != ".gz")
                          {

                            long _dest_length = fi.Length;

                            using (FileStream outFile = File.Create(_dest_name))
                              {
                                using (GZipStream Compress =new GZipStream(outFile, CompressionMode.Compress))
                                   {
                                     try
                                         {
                                          // Copy the source file into 
                                          // the compression stream.
                                          inFile.CopyTo(Compress);

                                          ConsoleWriter.WriteLine("info", 
                                          string.Format("Compressed {0} from {1} to {2} bytes.",
                                          fi.Name, 
                                          fi.Length.ToString(),
                                          outFile.Length.ToString()), 1);

                                          _dest_length = outFile.Length;
                                    }
                                    finally
                                    {
                                    Compress.Flush();
                                    Compress.Close();
                                    }
                                }
                            }

                            // If the result is not smaller, the .gz file is deleted and the
                            // original path is returned, just as for a file that already ends in
                            // .gz.
                            if (_dest_length < fi.Length)
                                {
                                output.Compressed = true;
                                output.FileName = _dest_name;
                                }
                            else
                                {
                                output.Compressed = false;
                                output.FileName = fi.FullName;
                                File.Delete(_dest_name);
                                }
                        }
                        else
                        {
                         output.Compressed = false;
                         output.FileName = fi.FullName;
                         }
                }
        
            }
            catch
            {
                try
                {
                    // Failures during cleanup are ignored so that the method still returns the
                    // uncompressed result.
                    if (_dest_name != null && File.Exists(_dest_name))
                    {
                        File.Delete(_dest_name);
                    }
                }
                catch
                {
                }
            }
            return output;
        }


        /// <summary>
        /// Decompresses a gzip file into the same path without its last extension, replacing any
        /// file already there through File.Create; errors are logged, not thrown.
        /// </summary>
        public static void DecompressFile(FileInfo fi)
        {
            try
                {
                    // Get the stream of the source file.
                    using (FileStream inFile = new FileStream(fi.FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                    {
                        // Strip the last extension, for example
                        // report.doc.gz becomes report.doc.


                        string origName = fi.FullName;
                        string curFile = origName.Remove(origName.Length -
                            fi.Extension.Length);

                        //Create a file for the decompressed data.
                        using (FileStream outFile = File.Create(curFile))
                        {
                            using (GZipStream Decompress = new GZipStream(inFile, CompressionMode.Decompress))
                                {
                                    try
                                      {
                                        // Copy the decompression stream
                                        // into the output file.
                                        Decompress.CopyTo(outFile);
                                        ConsoleWriter.WriteLine("info", string.Format("Decompressed: {0}", fi.Name), 1);
                                    }
                                    finally
                                    {
                                    Decompress.Flush();
                                    Decompress.Close();
                                    }

                               }
                         }
                    }
        
                    }
           catch (Exception ex)
                    {
                    ConsoleWriter.WriteLine(ex, fi);
                    }
        }

    }
}
