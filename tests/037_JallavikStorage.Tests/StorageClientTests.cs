/*
 * Exercises the file and directory services from StorageClient.Context against a temporary folder
 * on the local disk: writing, copying, moving and deleting files, uploading from a stream or a
 * file, making thumbnails and listing files. Each test instance creates its own root through the
 * directory service, and Dispose removes it if it is still there, because one test deletes it
 * itself. Several steps check the results with System.IO directly, so the paths handed to the
 * services are plain local paths.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using Jallavik.Storage;
using Xunit;

namespace Jallavik.Storage.Tests
{
    /// <summary>
    /// The local file and directory services, reached as the program reaches them: through
    /// StorageClient.Context, built from the unity.storage section of App.config.
    /// </summary>
    public class StorageClientTests : IDisposable
    {
        /// <summary>
        /// A GUID per instance keeps the roots of different tests and runs apart.
        /// </summary>
        private readonly string root = Path.Combine(Path.GetTempPath(), "jallavik-storage-" + Guid.NewGuid().ToString("N"));

        public StorageClientTests()
        {
            StorageClient.Context.Directory.CreateDirectory(root);
        }

        public void Dispose()
        {
            // The check is needed because the GetFiles test deletes root itself, and
            // Directory.Delete throws on a missing folder.
            if (Directory.Exists(root))
            {
                Directory.Delete(root, true);
            }
        }

        private string PathOf(string name)
        {
            return Path.Combine(root, name);
        }

        [Fact]
        public void WriteCopyMoveDelete()
        {
            var files = StorageClient.Context.File;
            var a = PathOf("a.txt");
            var b = PathOf("b.txt");
            var c = PathOf("c.txt");

            // The text comes before the path here, the reverse of System.IO.File.WriteAllText.
            files.WriteAllText("first text", a);
            Assert.True(files.Exists(a));
            // Length counts bytes: "first text" is 10 ASCII characters, so 10 bytes in UTF-8.
            Assert.Equal(10, files.Length(a));

            files.Copy(a, b, false);
            Assert.Equal("first text", System.Text.Encoding.UTF8.GetString(files.DownloadByteArray(b)));

            // Copy without overwrite keeps an existing file and refuses.
            files.WriteAllText("second", a);
            Assert.Throws<IOException>(() => files.Copy(a, b, false));
            // With overwrite true the copy replaces b, which now holds the second text.
            files.Copy(a, b, true);
            Assert.Equal("second", System.Text.Encoding.UTF8.GetString(files.DownloadByteArray(b)));

            files.Move(b, c);
            Assert.False(files.Exists(b));
            Assert.True(files.Exists(c));

            files.Delete(c);
            Assert.False(files.Exists(c));
            // A missing file gives null properties rather than an exception.
            Assert.Null(files.GetObjectProperties(c));
        }

        [Fact]
        public void UploadStreamWritesFromTheStart()
        {
            var path = PathOf("upload.bin");
            using (var stream = new MemoryStream(new byte[] { 1, 2, 3, 4 }))
            {
                // The stream is left at its end, so UploadStream has to rewind it to write all
                // four bytes rather than none.
                stream.Position = 4;
                StorageClient.Context.File.UploadStream(stream, path);
            }
            Assert.Equal(new byte[] { 1, 2, 3, 4 }, File.ReadAllBytes(path));
            Assert.Equal(4, StorageClient.Context.File.GetObjectProperties(path).Length);
        }

        [Fact]
        public void UploadFileCopiesTheSourceToTheDestination()
        {
            var source = PathOf("source.txt");
            var dest = PathOf("dest.txt");
            File.WriteAllText(source, "uploaded text");

            StorageClient.Context.File.UploadFile(source, dest);

            Assert.Equal("uploaded text", File.ReadAllText(dest));
            // The source is still there afterwards, so the upload copies rather than moves.
            Assert.Equal("uploaded text", File.ReadAllText(source));
        }

        [Fact]
        public void ThumbnailFitsTheLongerSideTo128()
        {
            var source = PathOf("wide.png");
            var thumb = PathOf("wide-thumb.jpg");
            using (var bmp = new Bitmap(400, 300))
            {
                bmp.Save(source, ImageFormat.Png);
            }

            // The size passed is 50 by 50, yet the result is fitted to 128 on its longer side:
            // 400x300 becomes 128 wide and 300*128/400 = 96 high.
            Assert.True(StorageClient.Context.File.CreateThumbnail(source, thumb, 50, 50));

            using (var result = new Bitmap(thumb))
            {
                Assert.Equal(128, result.Width);
                Assert.Equal(96, result.Height);
                // The .jpg destination gets JPEG data, not the PNG format of the source.
                Assert.Equal(ImageFormat.Jpeg.Guid, result.RawFormat.Guid);
            }
        }

        [Fact]
        public void ThumbnailOfAFileThatIsNoImageIsRefused()
        {
            var source = PathOf("not-an-image.png");
            File.WriteAllText(source, "plain text");

            // A file that does not load as an image makes CreateThumbnail return false instead of
            // throwing.
            Assert.False(StorageClient.Context.File.CreateThumbnail(source, PathOf("thumb.jpg"), 128, 128));
        }

        [Fact]
        public void GetFilesThroughTheServiceSearchesSubfoldersForAPattern()
        {
            var directories = StorageClient.Context.Directory;
            var sub = PathOf("sub");
            directories.CreateDirectory(sub);
            File.WriteAllText(PathOf("top.txt"), "");
            File.WriteAllText(Path.Combine(sub, "inner.txt"), "");

            // The pattern form searches subfolders too and finds top.txt and sub/inner.txt; the
            // form without a pattern lists only top.txt.
            Assert.Equal(2, directories.GetFiles(root, "*.txt").Length);
            Assert.Single(directories.GetFiles(root));

            // Delete removes root together with its subfolder and files, which leaves nothing for
            // Dispose to delete.
            directories.Delete(root);
            Assert.False(directories.Exists(root));
        }
    }
}
