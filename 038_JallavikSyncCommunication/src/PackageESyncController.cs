/*
 * Runs a package-based eSync by going through the envelope's criteria one entity type at a time
 * and giving each type that is present its own handler. The constructor prepares the profile
 * before any run: work-area sync is turned off, and template sync is turned on only when the
 * package holds template files. ExecuteSyncActions visits content, folders, template files,
 * taxonomy, menus, collections and package definitions in that order, and writes a debug line for
 * each type that is absent. The pre-sync, error and post-sync strategy hooks pass the envelope to
 * PackageESyncStrategyRouter.
 */
using System;
using System.Collections.Generic;
using Jallavik.DbSync.Core;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;
using Jallavik.Cms.Extensibility;

namespace Jallavik.Sync.Communication
{
    [Serializable]
    internal class PackageESyncController : BaseESyncController
    {
        // D E C L A R A T I O N S
        #region - D E C L A R A T I O N S -
        protected PackageSyncEnvelope _envelope;
        #endregion

        // C O N S T R U C T O R S
        #region - C O N S T R U C T O R S -
        internal PackageESyncController(PackageSyncEnvelope envelope)
        {
            // The envelope's sync profile is changed here, so these flags apply to every handler
            // that is later initialized with this envelope.
            _envelope = envelope;
            _envelope.SyncProfile.SyncWorkArea = false;
            _envelope.SyncProfile.SyncTemplates = _envelope.ContainsCriteria(PackagedEntity.TemplateFile);
        }
        #endregion

        // P R O T E C T E D   M E T H O D S
        #region - P R O T E C T E D   M E T H O D S -
        protected override void ExecuteSyncActions()
        {
            // Checked before any handler is created, so a null envelope stops the run before any
            // entity type is synced.
            if (_envelope == null)
            {
                throw new ArgumentNullException("_envelope", "_envelope cannot be NULL.");
            }

            // sync content
            if (_envelope.ContainsCriteria(PackagedEntity.Content))
            {
                // Each entity type gets a new handler together with its own started and completed
                // status codes. The order of these blocks is the order in which the types are
                // synced.
                ExecutePackagedEntitySync(new PackagedContentSyncHandler(),
                    SyncStatusCode.SyncTaskCollectContentStarted, SyncStatusCode.SyncTaskCollectContentCompleted);
            }
            else
            {
                DebugWriter.WriteLine(DebugArea.PackageSync, "Package does not contain content data.");
            }

            // sync folder
            if (_envelope.ContainsCriteria(PackagedEntity.Folder))
            {
                ExecutePackagedEntitySync(new PackagedFolderSyncHandler(),
                    SyncStatusCode.SyncTaskCollectFolderStarted, SyncStatusCode.SyncTaskCollectFolderCompleted);
            }
            else
            {
                DebugWriter.WriteLine(DebugArea.PackageSync, "Package does not contain folder data.");
            }

            // sync template and template file
            if (_envelope.ContainsCriteria(PackagedEntity.TemplateFile))
            {
                ExecutePackagedEntitySync(new PackagedTemplateFileSyncHandler(),
                    SyncStatusCode.SyncTaskCollectTemplateFileStarted, SyncStatusCode.SyncTaskCollectTemplateFileCompleted);
            }
            else
            {
                DebugWriter.WriteLine(DebugArea.PackageSync, "Package does not contain template file data.");
            }

            // sync taxonomy
            if (_envelope.ContainsCriteria(PackagedEntity.Taxonomy))
            {
                ExecutePackagedEntitySync(new PackagedTaxonomySyncHandler(),
                    SyncStatusCode.SyncTaskCollectTaxonomyStarted, SyncStatusCode.SyncTaskCollectTaxonomyCompleted);
            }
            else
            {
                DebugWriter.WriteLine(DebugArea.PackageSync, "Package does not contain taxonomy data.");
            }

            // sync menu
            if (_envelope.ContainsCriteria(PackagedEntity.Menu))
            {
                ExecutePackagedEntitySync(new PackagedMenuSyncHandler(),
                    SyncStatusCode.SyncTaskCollectMenuStarted, SyncStatusCode.SyncTaskCollectMenuCompleted);
            }
            else
            {
                DebugWriter.WriteLine(DebugArea.PackageSync, "Package does not contain menu data.");
            }

            // sync collection
            if (_envelope.ContainsCriteria(PackagedEntity.Collection))
            {
                ExecutePackagedEntitySync(new PackagedCollectionSyncHandler(),
                    SyncStatusCode.SyncTaskCollectCollectionStarted, SyncStatusCode.SyncTaskCollectCollectionCompleted);
            }
            else
            {
                DebugWriter.WriteLine(DebugArea.PackageSync, "Package does not contain collection data.");
            }


            // sync package definition node(s)
            if (_envelope.ContainsCriteria(PackagedEntity.PackageDefinition))
            {
                ExecutePackagedEntitySync(new PackagedPackageDefinitionSyncHandler(),
                    SyncStatusCode.SyncTaskCollectPackageDefinitionStarted, SyncStatusCode.SyncTaskCollectPackageDefinitionCompleted);
            }
            else
            {
                DebugWriter.WriteLine(DebugArea.PackageSync, "Package does not contain package definition data.");
            }
        }

        /// <summary>
        /// Initializes the handler before running it, passing the envelope, the base controller's
        /// Service, the scope flag, the original sync direction, both site configurations and the
        /// two status codes. A null handler is logged and skipped.
        /// </summary>
        private void ExecutePackagedEntitySync(BasePackagedEntitySyncHandler handler, SyncStatusCode syncStartCode, SyncStatusCode syncCompletedCode)
        {
            if (handler == null)
            {
                DebugWriter.WriteLine(DebugArea.PackageSync, "Handler is NULL, exiting packaged entity sync...");
                return;
            }

            handler.Initialize(_envelope, Service, HasJallavikScope, _originalSyncDirection, RemoteSiteConfigData, SiteConfigData, syncStartCode, syncCompletedCode);
            handler.ExecutePackagedEntitySync();
        }

        protected override void RunPreSyncStrategy()
        {
            // A new event-args list is created on every pre-sync call, before the router's start
            // hook receives it, so entries from an earlier run are not carried over.
            _strategyCommandEventArgs = new List<Cms.Extensibility.SyncCommandEventArgs>();
            PackageESyncStrategyRouter.OnAfterESyncRunStartFromLocal(_envelope, _strategyCommandEventArgs);
        }

        protected override void RunSyncErrorStrategy(Exception ex)
        {
            // Gives the router's error hook the exception together with the envelope it occurred
            // on.
            PackageESyncStrategyRouter.OnAfterESyncRunErrorFromLocal(ex, _envelope);
        }

        protected override void RunPostSyncStrategy()
        {
            // Gives the router's completion hook the same envelope that the handlers ran against.
            PackageESyncStrategyRouter.OnAfterESyncRunCompleteFromLocal(_envelope);
        }

        #endregion
    }
}
