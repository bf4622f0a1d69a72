/*
 * Implements the directory service interface by forwarding each call unchanged to the static
 * DirectoryBlob methods. No checks or translation happen here.
 */
using System.IO;
using Jallavik.Cloud.Azure.Blob;
using DirectoryBlob = Jallavik.Cloud.Azure.Blob.DirectoryBlob;
using Jallavik.Storage;

namespace Jallavik.Cloud.Azure.Storage
{
	public class CloudDirectoryService : IDirectoryService
	{
		public void CreateDirectory(string path)
		{
			Blob.DirectoryBlob.CreateDirectory(path);
		}

		public bool Exists(string path)
		{
			return DirectoryBlob.Exists(path);
		}

		public void Delete(string path, bool recursive = true)
		{
			DirectoryBlob.Delete(path, recursive);
		}

		/// <summary>
		/// By default the search pattern is empty and the search covers all subdirectories. Both
		/// values go straight to DirectoryBlob.
		/// </summary>
		public string[] GetFiles(string path, string searchPattern = "", SearchOption searchOption = SearchOption.AllDirectories)
		{
			return Blob.DirectoryBlob.GetFiles(path, searchPattern, searchOption);
		}
	}
}
