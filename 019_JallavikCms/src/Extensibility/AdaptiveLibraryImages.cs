namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Contracts.Device;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Instrumentation;
    using System;
    using System.Web.Hosting;
    using System.Linq;
    using System.IO;

    /// <summary>
    /// Extensibility strategy that can be used for clearing out adaptive images from the file system that are either:
    /// a) no longer being used because the core image has been deleted
    /// or
    /// b) outdated because the core image has changed
    /// </summary>
    public class AdaptiveLibraryImages : LibraryStrategy
    {
        /// <summary>
        /// Created when the object is constructed, so the factory must be able to resolve these
        /// services by then.
        /// </summary>
        private ILibraryManager library = ObjectFactory.Get<ILibraryManager>();
        /// <summary>
        /// The log writer is resolved only when the first error is written.
        /// </summary>
        private Lazy<ILogWriter> logger = new Lazy<ILogWriter>(() => ObjectFactory.Get<ILogWriter>());
        private IAdaptiveImageProcessor processor = ObjectFactory.Get<IAdaptiveImageProcessor>();

        public ILibraryManager Library
        {
            get
            {
                return library;
            }
        }

        private ILogWriter Log
        {
            get
            {
                return logger.Value;
            }
        }

        /// <summary>
        /// Runs before the delete so the item can still be loaded to find its file path.
        /// </summary>
        public override void OnBeforeDelete(long id, CmsEventArgs eventArgs)
        {
            // Any failure is logged and swallowed, and then the base handler is skipped too.
            try
            {
                LibraryData item = Library.GetItem(id);

                // Only image items have resized copies; a missing item is skipped rather than
                // failing.
                if (item != null && item.LibraryType == LibraryType.images)
                {
                    string filePath = GetFilePath(item);
                    processor.ClearCache(filePath);
                }

                base.OnBeforeDelete(id, eventArgs);
            }
            catch (Exception ex)
            {
                Log.WriteError("Could not delete cached adaptive images for requested image; full exception has been logged");
                Log.WriteError(ex);
            }
        }

        public override void OnAfterAdd(LibraryData eventItem, CmsEventArgs eventArgs)
        {
            try
            {
                // The item is reloaded by id rather than using the event data, and the reloaded
                // copy is what gets passed to the base handler.
                LibraryData item = Library.GetItem(eventItem.Id);

                // Unlike OnBeforeDelete there is no null check, so a missing item throws and lands
                // in the catch.
                if (item.LibraryType == LibraryType.images)
                {
                    string filePath = GetFilePath(item);
                    processor.ProcessImage(filePath);
                }

                base.OnAfterAdd(item, eventArgs);
            }
            catch (Exception ex)
            {
                // This message says "delete" even on add, where images are being processed.
                Log.WriteError("Could not delete cached adaptive images for requested image; full exception has been logged");
                Log.WriteError(ex);
            }
        }

        public override void OnAfterUpdate(LibraryData eventItem, CmsEventArgs eventArgs)
        {
            try
            {
                LibraryData item = Library.GetItem(eventItem.Id);

                if (item.LibraryType == LibraryType.images)
                {
                    string filePath = GetFilePath(item);

                    // Even though we're "updating" the file reference, we pre-emptively clean out any cached files related to it
                    // to ensure that we're up to date, even if someone has placed a new file at that location instead of updating an 
                    // existing /folder/file.ext reference
                    processor.ClearCache(filePath);
                    processor.ProcessImage(filePath);
                }

                base.OnAfterUpdate(item, eventArgs);
            }
            catch (Exception ex)
            {
                Log.WriteError("Could not delete cached adaptive images for requested image; full exception has been logged");
                Log.WriteError(ex);
            }
        }
        
        private string GetFilePath(LibraryData item)
        {
            // Tries the path under the asset path first. For example, with an asset path of
            // "/assets/" and a FileName of "a.jpg", it maps "/assets/a.jpg".
            string absolutePath = HostingEnvironment.MapPath(Library.RequestInformation.AssetPath + item.FileName);

            // The FileName of library data is either relative to the asset path or to the site root
            if (File.Exists(absolutePath)) {
                return absolutePath;
            }
            else
            {
                // Falls back to mapping FileName from the site root; whether this file exists is
                // not checked.
                return HostingEnvironment.MapPath(item.FileName);
            }
        }
    }
}
