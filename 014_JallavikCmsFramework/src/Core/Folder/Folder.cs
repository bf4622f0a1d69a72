/*
 * Wraps a lazily created IFolderManager so callers can add, update, delete, fetch and list folders
 * through a CmsApi-derived class. Each public method forwards its arguments to the service. Any
 * exception is logged with EkException.LogException and rethrown with its original stack. The
 * service is obtained from ObjectFactory on first access, using the current RequestInformation,
 * and is cached for the rest of the instance's life.
 */
using System;
using System.Collections.Generic;


using Jallavik.Cms.Common;
using Jallavik.Cms.Organization;

namespace Jallavik.Cms.Framework.Core.Folder
{
    /// <summary>
    /// Obsolete and hidden from editor completion; the attribute message names the replacement
    /// type.
    /// </summary>
    [System.Obsolete("Use Jallavik.Cms.Framework.Organization.FolderManager"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class Folder : CmsApi<Folder>
    {
        /// <summary>
        /// Folder Service
        /// </summary>
        private IFolderManager _folderService;

        #region Constructors

        public Folder()
        {
        }

        /// <summary>
        /// This constructor is used to determine where to retrieve data from, such as
        /// from a cached copy, from staging, or live.
        /// </summary>
        /// <param name="mode"></param>
        public Folder(EkEnumeration.ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Public

        #region Properties

        /// <summary>
        /// Gets the folder service.
        /// </summary>
        protected IFolderManager FolderService
        {
            get
            {
                // ObjectFactory is called only when the field is still null, so all later calls
                // share the first service object.
                if (_folderService == null)
                {
                    _folderService = ObjectFactory.GetFolder(this.RequestInformation);
                }
                return _folderService;
            }
        }

        #endregion

        #region Methods

        public void Add(FolderData folderData)
        {
            try
            {
                this.FolderService.Add(folderData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // Logging happens before the bare throw, which rethrows the same exception with
                // its stack intact; the other methods repeat this.
                throw;
            }
        }

        public void Update(FolderData folderData)
        {
            try
            {
                this.FolderService.Update(folderData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Delete(long folderId)
        {
            try
            {
                this.FolderService.Delete(folderId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public FolderData GetItem(long folderId)
        {
            try
            {
                // The second argument is always false here, so callers of this wrapper cannot
                // request the other variant of the service's GetItem.
                return this.FolderService.GetItem(folderId, false);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<FolderData> GetList(Criteria<FolderProperty> criteria)
        {
            try
            {
                // Criteria goes to the service untouched; the returned list is passed straight
                // back.
                return FolderService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion

        #endregion
    }
}
