/*
 * Performs every storage operation on the local disk as static methods that FileService forwards
 * to, using System.IO for files, System.Drawing and the Svg library for thumbnails, and NAudio for
 * MP3 frames. ConvertStreamToByteArray and UploadStream close the streams they are given, so
 * callers must not reuse those streams. DownloadByteArray chains DownloadStream into
 * ConvertStreamToByteArray and relies on the latter to release the file handle. Missing files are
 * reported differently per method: GetObjectProperties returns null, CreateThumbnail returns
 * false, and Length and the copy methods throw.
 */
namespace Jallavik.Storage
{
    using NAudio.Wave;
    using System;
    using System.IO;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Drawing.Imaging;
    using System.Text;

    public class StorageHelper
    {
        /// <summary>
        /// Converts the stream to byte array.
        /// </summary>
        /// <param name="input">The input.</param>
        /// <returns></returns>
        public static byte[] ConvertStreamToByteArray(Stream input)
        {
            // Copies in 16 KB chunks until Read returns 0, reading from the current position to
            // the end; a 40 KB stream takes reads of 16, 16 and 8 KB, then a final 0.
            byte[] buffer = new byte[16 * 1024];
            using (MemoryStream ms = new MemoryStream())
            {
                int read;
                while ((read = input.Read(buffer, 0, buffer.Length)) > 0)
                {
                    ms.Write(buffer, 0, read);
                }
                // The input is closed and disposed here, which lets DownloadByteArray pass in a
                // freshly opened file stream without leaking it.
                input.Flush();
                input.Close();
                input.Dispose();
                return ms.ToArray();
            }
        }

        /// <summary>
        /// Writes all text.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <param name="contents">The contents.</param>
        public static void WriteAllText(string contents, string path)
        {
            // Arguments are swapped back into File.WriteAllText's path-then-contents order, and an
            // existing file is overwritten.
            File.WriteAllText(path, contents);
        }

        /// <summary>
        /// Writes all text.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <param name="contents">The contents.</param>
        /// <param name="encoding">The encoding.</param>
        public static void WriteAllText(string contents, string path, Encoding encoding)
        {
            File.WriteAllText(path, contents, encoding);
        }

        /// <summary>
        /// Uploads the file.
        /// </summary>
        /// <param name="sourceFileName">Name of the source file.</param>
        /// <param name="destFileName">Name of the dest file.</param>
        public static void UploadFile(string sourceFileName, string destFileName)
        {
            // The contents of sourceFileName are copied to destFileName, replacing any existing file.
            using (FileStream src = File.OpenRead(sourceFileName))
            using (FileStream fs = File.Create(destFileName))
            {
                src.CopyTo(fs);
                fs.Close();
            }
        }

        public static void Copy(string sourceFileName, string destFileName, bool overwrite)
        {
            // With overwrite false, File.Copy throws if the destination already exists.
            File.Copy(sourceFileName, destFileName, overwrite);
        }

        public static void Move(string sourceFileName, string destFileName)
        {
            // File.Move throws if the destination already exists.
            File.Move(sourceFileName, destFileName);
        }

        public static void Delete(string path)
        {
            File.Delete(path);
        }

        /// <summary>
        /// Exists the specified path.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <returns></returns>
        public static bool Exists(string path)
        {
            // Returns false for a directory path or a null path, since File.Exists does not throw.
            return File.Exists(path);
        }

        /// <summary>
        /// Downloads the stream.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <returns></returns>
        public static Stream DownloadStream(string path)
        {
            // The caller owns the returned stream and must dispose it.
            return File.OpenRead(path);
        }

        public static ObjectProperties GetObjectProperties(string path)
        {
            // Stays null when no file exists at path, which is how callers detect that the file is
            // absent.
            ObjectProperties rValue = null;

            FileInfo fInfo = new FileInfo(path);
            if (fInfo.Exists)
            {
                rValue = new ObjectProperties();
                rValue.Attributes = fInfo.Attributes;
                // FileInfo.LastWriteTime is local time, while a default-constructed
                // ObjectProperties holds a UTC time.
                rValue.LastWriteTime = fInfo.LastWriteTime;
                rValue.Length = fInfo.Length;
            }

            return rValue;
        }

        public static void UploadStream(Stream stream, string path)
        {
            // Rewinds so the whole stream is stored wherever the caller left it; on a non-seekable
            // stream this setter throws NotSupportedException.
            stream.Position = 0;
            int chunkSize = 1024 * 1024; // 1MB
            using (var reader = new BinaryReader(stream))
            using (var writer = new BinaryWriter(File.Open(path, FileMode.Create)))
            {
                byte[] buffer;
                int totalBytesRead = 0;
                // ReadBytes returns up to 1 MB, and an empty array at end of stream, which ends
                // the loop; a 2.5 MB stream is written as chunks of 1, 1 and 0.5 MB.
                buffer = reader.ReadBytes(chunkSize);
                while (buffer.Length > 0)
                {
                    writer.Write(buffer, 0, buffer.Length);
                    totalBytesRead += buffer.Length;
                    buffer = reader.ReadBytes(chunkSize);
                }
                writer.Flush();
                writer.Close();
                // Disposing the reader closes the caller's stream as well.
                reader.Close();
            }
        }

        public static bool CreateThumbnail(string sourceFileName, string destFileName, int width, int height)
        {
            try
            {
                using (var fs = File.OpenRead(sourceFileName))
                using (var fsw = File.OpenWrite(destFileName))
                {
                    Bitmap bmp, bmpThumb;
                    // SVG files are rendered from their path by the Svg library, so the already
                    // opened fs is not read for them; other formats are decoded from fs by GDI+.
                    if (sourceFileName.EndsWith(".svg", StringComparison.OrdinalIgnoreCase))
                    {
                        var svgDoc = Svg.SvgDocument.Open(sourceFileName);
                        bmp = svgDoc.Draw();
                    }
                    else
                    {
                        bmp = new Bitmap(fs);
                    }
                    // The incoming width and height are overwritten so the longer side becomes 128
                    // and the aspect ratio is kept using integer division: 400x300 gives 128x96,
                    // 300x400 gives 96x128, and a square falls to the else branch as 128x128.
                    if (bmp.Width > bmp.Height)
                    {
                        width = 128;
                        height = 128 * bmp.Height / bmp.Width;
                    }
                    else
                    {
                        height = 128;
                        width = 128 * bmp.Width / bmp.Height;
                    }
                    bmpThumb = new Bitmap(width, height);
                    using (Graphics graphics = Graphics.FromImage(bmpThumb))
                    {
                        graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;
                        graphics.SmoothingMode = SmoothingMode.AntiAlias;
                        graphics.PixelOffsetMode = PixelOffsetMode.HighQuality;
                        graphics.DrawImage(bmp, 0, 0, width, height);
                    }
                    // The thumbnail is always encoded as JPEG, whatever the extension of
                    // destFileName.
                    bmpThumb.Save(fsw, ImageFormat.Jpeg);
                    fs.Flush();
                    fs.Close();
                    fs.Dispose();
                    fsw.Flush();
                    fsw.Close();
                    fsw.Dispose();
                }
                return true;
            }
            catch
            {
                // Any failure, from an unreadable source to an undecodable image, becomes false
                // instead of an exception, and by then File.OpenWrite may already have created
                // destFileName.
                return false;
            }
        }

        public static byte[] DownloadByteArray(string path)
        {
            // ConvertStreamToByteArray closes the stream that DownloadStream opens.
            return ConvertStreamToByteArray(DownloadStream(path));
        }

        /// <summary>
        /// Lengths the specified path.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <returns></returns>
        public static long Length(string path)
        {
            // Throws FileNotFoundException when no file exists at path.
            return new FileInfo(path).Length;
        }

        /// <summary>
        /// Combines the mp3 files.
        /// </summary>
        /// <param name="inputFiles">The input files.</param>
        /// <param name="output">The output.</param>
        public static void CombineMp3Files(IEnumerable<string> inputFiles, Stream output)
        {
            // Files are appended in enumeration order; an input that Mp3FileReader cannot open
            // throws and leaves output partly written.
            foreach (string file in inputFiles)
            {
                using (Mp3FileReader mp3Reader = new Mp3FileReader(file))
                {
                    // Position 0 means nothing has been written yet, so only the first file's
                    // ID3v2 tag is kept and later tags are dropped; output must support reading
                    // Position.
                    if (output.Position == 0 && mp3Reader.Id3v2Tag != null)
                    {
                        output.Write(mp3Reader.Id3v2Tag.RawData, 0, mp3Reader.Id3v2Tag.RawData.Length);
                    }
                    Mp3Frame frame;
                    // Frames are copied as raw bytes with no decoding or re-encoding, so no format
                    // matching between the inputs takes place.
                    while ((frame = mp3Reader.ReadNextFrame()) != null)
                        output.Write(frame.RawData, 0, frame.RawData.Length);
                }
            }
        }
    }
}
