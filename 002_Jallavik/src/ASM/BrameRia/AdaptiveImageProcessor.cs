using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Web;
using System.Web.Hosting;
using Jallavik.ASM.BrameRia.AdaptiveImages;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Contracts.Device;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Mobile;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Settings.Mobile;
using Jallavik.Storage;

namespace Jallavik.ASM.BrameRia
{
	/// <summary>
	/// Resizes Adaptive Images based on the device used to view the site.
	/// </summary>
	public class AdaptiveImageProcessor : IAdaptiveImageProcessor
	{
		/// <summary>
		/// Static locks and state are shared by all instances, so any instance sees the cache and
		/// settings of the others.
		/// </summary>
		private static object cacheLock = new object();
		private static object settingsLock = new object();
		private static Lazy<List<string>> mappedIncludePathList;
		private static Func<List<string>> mappedIncludePathListLoader = () =>
			AdaptiveImageSettings.IncludePathList
				.Select(path => HostingEnvironment.MapPath(path).ToLower().TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar)
				.ToList();
		private static AdaptiveImageProcessor instance = new AdaptiveImageProcessor();

		/// <summary>
		/// Gets the single instance of AdaptiveImageProcessor (Singleton pattern).
		/// </summary>
		/// <value>The <see cref="AdaptiveImageProcessor">AdaptiveImageProcessor instance</see>.</value>
		[Obsolete("Instances handle shared resources in a thread-safe manner. To avoid multiple constructions, please reference statically in your own implementation.")]
		public static AdaptiveImageProcessor Instance { get { return instance; } }

		#region Constructors

		/// <summary>
		/// Settings must load before the cache is built, because the cache is created from them.
		/// Each new instance reloads settings and replaces the shared cache.
		/// </summary>
		public AdaptiveImageProcessor()
		{
			ReloadSettings();
			lock (cacheLock)
			{
				Cache = new AdaptiveImageProcessorCache(AdaptiveImageSettings);
			}
		}
		#endregion

		/// <summary>
		/// Gets the breakpoints (Screen Specific Grid Sizes) stored in cache.
		/// </summary>
		/// <value>The breakpoints.</value>
		[Obsolete("Use IDeviceBreakpointManager.GetList to retrieve CMS breakpoints.")]
		public List<DeviceBreakpointData> BreakPoints { get { return Cache.Breakpoints; } }

		/// <summary>
		/// Gets the count of cached images in the Web Application Level cache
		/// </summary>
		public int Level1CacheCount { get { return Cache.Level1CacheCount; } }

		/// <summary>
		/// Gets the count of cached images in the File System Level
		/// </summary>
		public int Level2CacheCount { get { return Cache.Level2CacheCount; } }

		/// <summary>
		/// Gets or sets the AdaptiveImageProcessorCache cache.
		/// </summary>
		/// <value>The cache.</value>
		internal static AdaptiveImageProcessorCache Cache { get; set; }

		/// <summary>
		/// Gets or sets the <see cref="AdaptiveImageSettingData" /> used to inform the <see cref="AdaptiveImageProcessorCache"/>.
		/// Upgraded on first request to the Adaptive Image Processor or any invocation of <see cref="ReloadSettings()" />.
		/// </summary>
		/// <value>The <see cref="AdaptiveImageSettingData" /> instance.</value>
		protected static AdaptiveImageSettingData AdaptiveImageSettings { get; set; }

		/// <summary>
		/// A memoized list of mapped physical paths for the include paths given 
		/// in the adaptive image settings.
		/// </summary>
		protected static List<string> MappedIncludePathList { get { return mappedIncludePathList.Value; } }

		/// <summary>
		/// <see cref="AdaptiveImageProcessorCache.ClearCache()">Clears the AdaptiveImageProcessorCache</see>.
		/// </summary>
		[Obsolete("The function has been replaced by IAdaptiveImageProcessor.ClearVolatileCache.")]
		public void ClearCache() { ClearVolatileCache(); }

        /// <summary>
        /// Lower-cases the path because cache entries are keyed by lower-case file names.
        /// </summary>
        public void ClearCache(string imageFile)
        {
            imageFile = imageFile.ToLower();

            ClearPersistentCache(imageFile);
            Cache.ClearVolatileCache(imageFile);
        }

		/// <summary>
		/// Deletes all the cached images (resized images) stored for a given <paramref name="imageFile" />.
		/// </summary>
		/// <param name="imageFile">The path to the source image file.</param>
		public void ClearPersistentCache(string imageFile)
		{
			lock (cacheLock)
			{
				Cache.ClearPersistentCache(imageFile.ToLower());
			}
		}

		/// <summary>
		/// Clears the application level cache.
		/// </summary>
		public void ClearVolatileCache()
		{
			lock (cacheLock)
			{
				Cache.ClearVolatileCache();
			}
		}

		/// <summary>
		/// <see cref="ClearPersistentCache(string)">Clears the persistent cache</see> for a given image file.
		/// </summary>
		/// <param name="imageFile">Path to the image.</param>
		[Obsolete("The function this served is now handled automatically by library strategy events. To manually force deleting an image's file cache for all breakpoints, please use IAdaptiveImageProcessor.ClearPersistentCache.")]
		public void DeleteCachedImages(string imageFile) { ClearPersistentCache(imageFile); }

		/// <summary>
		/// Processes an image for every cached breakpoint.
		/// </summary>
		/// <param name="imageFile">Path to the image.</param>
		public void ProcessImage(string imageFile)
		{
			foreach (DeviceBreakpointData breakpoint in Cache.Breakpoints)
			{
				ProcessImage(imageFile, breakpoint, null);
			}
		}

		/// <summary>
		/// Processes an image for the breakpoint whose <see cref="DeviceBreakpointData.FileLabel" /> matches
		/// <paramref name="fileLabel" />, or the current user's breakpoint when none matches.
		/// </summary>
		/// <param name="imageFile">Path to the image.</param>
		/// <param name="fileLabel">Label given to the resized image on output.</param>
		public AdaptedImageData ProcessImage(string imageFile, string fileLabel)
		{
			return ProcessImage(imageFile, null, fileLabel);
		}

		/// <summary>
		/// Resizes the image for all <see cref="DeviceBreakpointData" />.
		/// </summary>
		/// <param name="ignored">App configuration state. Not used.</param>
		/// <param name="imageFile">Path to the image.</param>
		[Obsolete("The function this served is now handled automatically by library strategy events. To manually force (re)generation of an image's file cache for all breakpoints, please use the appropriate IAdaptiveImageProcessor.ProcessImage overload.")]
		public void ProcessImageForAllConfig(EkRequestInformation ignored, string imageFile) { ProcessImage(imageFile); }

		/// <summary>
		/// Reloads the configured adaptive image settings.
		/// Called internally first time this handler is referenced.
		/// </summary>
		public void ReloadSettings()
		{
			lock (settingsLock)
			{
				AdaptiveImageSettings = null;
				LoadAdaptiveImageSettings();
				// Builds a new lazy list so paths are mapped again from the reloaded settings;
				// thread-safe mode maps them once even when requests arrive together.
				mappedIncludePathList = new Lazy<List<string>>(mappedIncludePathListLoader, true);
			}
		}

		/// <summary>
		/// Writes the resized image to the response when the image can be processed.
		/// </summary>
		/// <param name="context">The context.</param>
		/// <param name="filePath">The file path.</param>
		/// <param name="assetFileName">Name of the asset file.</param>
		public bool TryWriteResponse(HttpContext context, string filePath, string assetFileName)
		{
			string breakpointFileLabel = null;
			if (context != null && context.Request != null)
			{
				// The query string value picks a breakpoint by file label; a missing value falls
				// back to the current user's breakpoint.
				breakpointFileLabel = context.Request.QueryString[AdaptiveImageSettings.DirectAccessQueryString];
			}
			AdaptedImageData image = ProcessImage(filePath, breakpointFileLabel);

			if (image != null)
			{
				//Prior to writing a response, we need to guarantee that the dispositions are correct.
				//Inline dispositions allow the item to be rendered directly and by default on
				//browsers, and attachment allows for download prompts.
				//We need to retain the filename and keep the asset as an inline disposition.
				if (!string.IsNullOrEmpty(assetFileName))
				{
					context.Response.Headers.Remove("Content-Disposition");
					context.Response.AppendHeader("Content-Disposition", string.Format("inline; filename=\"{0}\"", assetFileName));
				}
				// The length comes from the cached bytes, and the whole of them is written below.
				context.Response.AppendHeader("Content-Length", image.ImageContent.Length.ToString());
				using (MemoryStream responseStream = image.GetImageContentStream())
				{
					Write(responseStream, context.Response.OutputStream);
				}

				return true;
			}

			return false;
		}

		#region private methods

		//Upgrades AdaptiveImageProcessor settings and breakpoints from legacy storage 
		//(web.config) to the CMS database.
		private static void LoadAdaptiveImageSettings()
		{
			IAdaptiveImageSetting settingsManager = null;
			try
			{
				// Load the settings on first handler, to save the database lookups. These are the authoritative settings.
				if (AdaptiveImageSettings == null)
				{
					// load the settings we want into our cache
					settingsManager = ObjectFactory.Get<IAdaptiveImageSetting>();
					// A null result or an Id of 0 means nothing is stored yet and starts the
					// migration below.
					AdaptiveImageSettings = settingsManager.GetSettings();
				}
			}
			catch (Exception)
			{
				throw;
			}

			// Upgrade the settings from legacy web.config storage as needed.
			try
			{
				// This means there were no settings in the DB - probably an upgrade.
				if (AdaptiveImageSettings == null || AdaptiveImageSettings.Id == 0)
				{
					AdaptiveImageLegacyConfigurationAdapter settingsAdapter = new AdaptiveImageLegacyConfigurationAdapter();
					settingsAdapter.MigrateLegacyAdaptiveImageSettings();

					// set our cache now
					AdaptiveImageSettings = settingsManager.GetSettings();
				}
			}
			catch (MissingAdaptiveImageProcessConfigException)
			{
				ILogWriter log = ObjectFactory.Get<ILogWriter>();
				log.WriteError("Could not load correct settings to process adaptive images, because no settings were found in the database and there was no AdaptiveImageProcessorConfig found in the configuration file to migrate. This can happen on upgrade. Insert an AdaptiveImageProcessorConfig into the web.config from a reference copy to resolve this.");
			}
			catch (AdaptiveImageSettingMigrationException ex)
			{
				ILogWriter log = ObjectFactory.Get<ILogWriter>();
				log.WriteError("Could not load correct settings to process adaptive images, because legacy settings could not be migrated from the configuration; logging full exception.");
				log.WriteError(ex);
			}
			catch (Exception ex)
			{
				ILogWriter log = ObjectFactory.Get<ILogWriter>();
				log.WriteError(string.Format("Could not load correct settings to process adaptive images due to error \"{0}\"; logging full exception.", ex.Message));
				log.WriteError(ex);
			}
		}

		/// <summary>
		/// Resizes only enabled breakpoints with a positive width, and only files that exist and
		/// reach the size threshold.
		/// </summary>
		private bool CanProcessImageFile(string imageFile, DeviceBreakpointData breakpoint)
		{
			if (   breakpoint.AdaptiveImageData == null
				|| !breakpoint.AdaptiveImageData.Enabled
				|| breakpoint.AdaptiveImageData.Width <= 0
				|| !Storage.StorageClient.Context.File.Exists(imageFile)
				|| (GetFileSize(imageFile) < AdaptiveImageSettings.ImageSizeThresholdKB))
			{
				return false;
			}
			return true;
		}

        /// <summary>
        /// Returns a <see cref="DeviceBreakpointData" /> definition for a given <paramref name="requestedImageFileLabel" />, defaulting to the
        /// <see cref="UserContext.GetCurrentUserDeviceBreakpoints()">current user's device breakpoints</see> when no cached 
        /// <see cref="DeviceBreakpointData">CMS device breakpoint definition</see> is found.
        /// </summary>
        /// <param name="requestedImageFileLabel">The file label of the requested breakpoint.</param>
        /// <returns>A <see cref="DeviceBreakpointData" /> definition for a given 
        /// <paramref name="requestedImageFileLabel" /> or the <see cref="UserContext.GetCurrentUserDeviceBreakpoints()">current user's
        /// device breakpoints</see>.</returns>
		private DeviceBreakpointData GetBreakpoint(string requestedImageFileLabel)
		{
			DeviceBreakpointData breakpoint = null;
			if (!string.IsNullOrEmpty(requestedImageFileLabel))
			{
				requestedImageFileLabel = requestedImageFileLabel.ToLower();
				breakpoint = Cache.Breakpoints.FirstOrDefault(delegate(DeviceBreakpointData x)
				{
					// Label matching ignores case; the first breakpoint found wins when labels are
					// repeated.
					return x.FileLabel.ToLower() == requestedImageFileLabel;
				});
			}
			if (breakpoint == null)
			{
				//@ If can't find breakpoint for image, use default user's
				breakpoint = UserContext.GetCurrentUserDeviceBreakpoints();
			}
			return breakpoint;
		}

        /// <summary>
        /// Gets the size of the file.
        /// </summary>
        /// <param name="imageFile">The image file.</param>
        /// <returns>the size of the file.</returns>
		private long GetFileSize(string imageFile)
		{
			ImageFileInfo imageInfo = Cache.GetImageInfo(imageFile);
			// cache miss one level.
			if (imageInfo == null)
			{
				imageInfo = new ImageFileInfo();
				imageInfo.FileName = imageFile;
				// Integer division gives whole kilobytes, rounding down: a 2,047-byte file counts
				// as 1 KB.
				imageInfo.FileSize = Storage.StorageClient.Context.File.Length(imageFile) / 1024;
				Cache.InsertImageInfo(imageInfo);
			}
			return imageInfo.FileSize;
		}

        /// <summary>
        /// Determines whether the image is managed.
        /// </summary>
        /// <param name="filePath">The filepath.</param>
        /// <returns></returns>
		private bool IsImageManaged(HttpServerUtility serverUtility, string filePath)
		{
			// A plain prefix test against mapped paths that are lower-case and end in a backslash;
			// the path passed in has already been lower-cased.
			return MappedIncludePathList.Any(path => filePath.StartsWith(path));
		}

        /// <summary>
        /// Checks the image cache for the resized image. Else reads the image from the file system,
        /// resizes the image and stores the response in the cache.
        /// </summary>
		/// <param name="imageFile"></param>
		/// <param name="breakpointData"></param>
		/// <param name="breakpointFileLabel"></param>
		private AdaptedImageData ProcessImage(string imageFile, DeviceBreakpointData breakpointData, string breakpointFileLabel)
		{
			// Lower-cased first so the prefix checks, cache keys and storage paths all use one
			// case.
			imageFile = imageFile.ToLower();
			// Only process image files
			if (!EkFunctions.IsImage(Path.GetExtension(imageFile)))
			{
				return null;
			}

            // If not managed by CMS return early.
            if (!IsImageManaged(HttpContext.Current.Server, imageFile))
            {
                return null;
            }

			DeviceBreakpointData breakpoint = breakpointData ?? GetBreakpoint(breakpointFileLabel);
			if (breakpoint == null || !CanProcessImageFile(imageFile, breakpoint))
            {
                return null;
            }

			var resizedImageData = Cache.GetImage(imageFile, breakpoint);
			// cache miss
			if (resizedImageData == null)
			{
				resizedImageData = new AdaptedImageData();
				resizedImageData.FileName = imageFile;

				using (var stream = new MemoryStream())
				{
					// generate resized image byte
					IResizeProvider resizer = ObjectFactory.Get<IResizeProvider>();
					resizer.ResizeImage(resizedImageData.FileName, stream, breakpoint.AdaptiveImageData.Width, breakpoint.AdaptiveImageData.Height);
					resizedImageData.ImageContent = stream.ToArray();

					// insert it, then use modified data to save
					resizedImageData = Cache.InsertImage(resizedImageData, breakpoint);
					// ToArray did not move the stream position, which is at the end after the
					// resize; rewinding lets the upload read the whole image.
					stream.Position = 0;
					Storage.StorageClient.Context.File.UploadStream(stream, resizedImageData.CachePath);
				}
			}

            return resizedImageData;
		}

		/// <summary>
		/// Writes the content of the source stream to the destination stream..
		/// </summary>
		/// <param name="source">The source.</param>
		/// <param name="destination">The destination.</param>
		private void Write(Stream source, Stream destination)
		{
			// The buffer is no larger than the data left: 3,000 bytes remaining gives a 3,000-byte
			// buffer, and anything at or over 8,192 is capped at 8,192.
			int bufferSize = source.CanSeek ? (int)Math.Min(source.Length - source.Position, 8192) : 8192;
			byte[] buffer = new byte[bufferSize];
			int bytesRead;

			do
			{
				bytesRead = source.Read(buffer, 0, buffer.Length);
				// The final zero-byte read writes nothing and ends the loop.
				destination.Write(buffer, 0, bytesRead);
			} while (bytesRead != 0);
		}
		#endregion
	}
}
