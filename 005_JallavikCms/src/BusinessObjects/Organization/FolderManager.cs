/*
 * Manages CMS folders for one request. It validates and saves folder records, writes their
 * permission, template and XML configuration settings through the content API, and reads folders
 * back with optional extra details. Reads go through a lazily built FolderDal. When a
 * FolderCriteria asks for child properties, FillFolderProperties adds details to each result using
 * the lazily built EkContent. Add and Update both run ValidateDataObject, save the core record and
 * then call UpdateFolderProperties, which re-reads the stored row to decide whether permission
 * inheritance must be broken. Methods that change metadata, taxonomy or template assignments first
 * check the caller's role or folder rights and throw CmsException when refused.
 */
using Jallavik.Cms;
using Jallavik.Cms.Content;
using Jallavik.Cms.Common;
using Jallavik.Cms.Core.Folder.DataIO;
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Jallavik.Cms.Organization;
using System.ComponentModel;

namespace Jallavik.Cms.BusinessObjects.Organization
{
    using System.Reflection;

    public class FolderManager : CmsBusinessObject, IFolderManager
    {
        /// <summary>
        /// Created on first use by the folderDal property and reused for the rest of this manager's
        /// life.
        /// </summary>
        private FolderDal _folderDalInstance;
        /// <summary>
        /// Lazily created EkContent used for enrichment, taxonomy, approval and some template
        /// calls, while other calls go through the base class's Content.
        /// </summary>
        private Jallavik.Cms.Content.EkContent _ekcontent;
        /// <summary>
        /// Strategies registered under "Folder", loaded once by StrategyList.
        /// </summary>
        private List<Extensibility.FolderStrategy> _strategyList = null;

        #region constructor

        /// <summary>
        /// Leaves request information unset; folderDal then throws InvalidObjectException until
        /// RequestInformation is supplied.
        /// </summary>
        public FolderManager()
        {
        }

        /// <summary>
        /// Hands request information to the base, which is what folderDal and ekContent read when
        /// they are first built.
        /// </summary>
        public FolderManager(EkRequestInformation requestInformation) : base(requestInformation)
        {
            
        }
        #endregion

        #region private
        /// <summary>
        /// Builds the data-access object on first read only. Checking RequestInformation first
        /// gives a clear InvalidObjectException instead of passing null to FolderDal. The instance
        /// is cached, so later changes to RequestInformation do not reach it.
        /// </summary>
        private FolderDal folderDal
        {
            get
            {
                if (_folderDalInstance == null)
                {
                    if (RequestInformation == null)
                    {
                        throw new Common.InvalidObjectException("RequestInformation property must be set before using class.");
                    }

                    _folderDalInstance = new Jallavik.Cms.Core.Folder.DataIO.FolderDal(RequestInformation);
                }

                return _folderDalInstance;
            }
        }

        /// <summary>
        /// Same lazy pattern as folderDal but with no null check, so it is built from whatever
        /// RequestInformation holds at first use.
        /// </summary>
        private EkContent ekContent
        {
            get
            {
                if (_ekcontent == null)
                {
                    _ekcontent = new EkContent(RequestInformation);
                }
                return _ekcontent;
            }
        }
        #endregion

        #region FolderData CRUD operation

        /// <summary>
        /// Adds a new folder
        /// </summary>
        /// <param name="folderData"></param>
        /// <returns></returns>
        public FolderData Add(FolderData folderData)
        {
            // Only the first flag definition is kept. With three flags, FolderFlags becomes a
            // one-element array holding the first. If the first entry is null, FolderFlags is set
            // to null because list is never assigned. A null or empty array is left as it is.
            FlagDefData[] list = null;
            // Start and end logging brackets each public method, with the end call in finally so
            // it is written even when the body throws.
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // Rejects a bad folder type, an unknown parent, an unresolved template or unknown
                // metadata ids before anything is written.
                this.ValidateDataObject(folderData);
                if (folderData.FolderFlags != null && folderData.FolderFlags.Length > 0)
                {
                    if (folderData.FolderFlags[0] != null)
                    {
                        list = new FlagDefData[1] { folderData.FolderFlags[0] };
                    }

                    folderData.FolderFlags = list;
                }

                // Passed by ref so the add call can replace folderData; UpdateFolderProperties and
                // the return value then use the object as it stands afterward, including its Id.
                Content.AddContentFolderv2_0(ref folderData);
                // Permissions, templates and XML configurations are written in a second step,
                // after the core record exists.
                UpdateFolderProperties(folderData);
                return folderData;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates the folder
        /// </summary>
        /// <param name="folderData"></param>
        /// <returns></returns>
        public FolderData Update(FolderData folderData)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // Same validation as Add, but FolderFlags are passed through without trimming.
                this.ValidateDataObject(folderData);
                Content.UpdateFolder(folderData);
                UpdateFolderProperties(folderData);
                return folderData;
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes the specified folder Id
        /// </summary>
        /// <param name="folderId"></param>
        public void Delete(long folderId)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // No permission check or strategy hook runs here; the id goes straight to the
                // content API.
                Content.DeleteFolderById(folderId);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }
        #endregion

        #region FolderData operation
        public void AssignMetadata(long folderId, long metadataTypeId, bool isRequired)
        {
            // Wraps the single id in a list so both overloads share one path.
            AssignMetadata(folderId, new List<long>() { metadataTypeId }, isRequired);
        }

        public void AssignMetadata(long folderId, List<long> metadataTypeIds,bool isRequired) 
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // Permission is checked before the empty-list early return, so an unauthorized
                // caller gets CmsException even when there is nothing to assign.
                ReadUserPermission(folderId);
                if (metadataTypeIds == null || metadataTypeIds.Count == 0)
                {
                    return;
                }

                // Fetched with child properties so FolderTemplates, TemplateId and
                // XmlConfiguration are filled from storage before Update writes them back. GetItem
                // returns null when the folder is missing or its type is outside 0 and 1.
                FolderData fdata = GetItem(folderId, true);
                if (fdata == null || fdata.Id == 0)
                {
                    throw new CmsException(GetMessage("invalid folder id"));
                }
                MetadataTypeCriteria criteria = new MetadataTypeCriteria();

                // All requested ids are looked up in one In query, and a count mismatch means some
                // were not found. Example: ids [5, 9, 12] where only 5 and 12 come back throws
                // "Some metadata type id 9 invalid"; missing ids are listed in ascending order.
                criteria.AddFilter(MetadataTypeProperty.Id, CriteriaFilterOperator.In, metadataTypeIds);
                List<ContentMetaData> testList = Jallavik.Cms.ObjectFactory.GetMetadataTypeManager(RequestInformation).GetList(criteria);
                if (testList.Count != metadataTypeIds.Count)
                {
                    throw new CmsException("Some metadata type id " + String.Join(",",  metadataTypeIds.Except(testList.Select(x => x.Id)).OrderBy(y => y).ToList()) + " invalid");
                }

                // Current assignments are read before inheritance is switched off, so they can be
                // attached directly to the folder afterward with their own Required flags.
                List<ContentMetaData> oldMeta = Content.GetMetadataByFolder(folderId);
                fdata.IsMetaInherited = false;
                // Update re-runs ValidateDataObject and UpdateFolderProperties on the fetched
                // data, so the folder's template and XML settings are rewritten as well.
                Update(fdata);
                oldMeta.ForEach(omd =>
                {
                    Content.AssignFieldToFolder(folderId, omd.Id, true, omd.Required);
                });
                Content.ActivateMetadataToFolder(folderId, oldMeta.Select(x => x.Id).ToArray());

                // New ids are assigned after the old ones. An id in both lists gets a second
                // AssignFieldToFolder call, this time with isRequired.
                metadataTypeIds.ForEach(id =>
                {
                    Content.AssignFieldToFolder(folderId, id, true, isRequired);
                });
                Content.ActivateMetadataToFolder(folderId, metadataTypeIds.ToArray());
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        public void UnassignMetadata(long folderId, long metadataTypeId)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            ReadUserPermission(folderId);
            try
            {
                // The assignment is switched off with required false before the id is deactivated;
                // nothing checks that the id was assigned or exists.
                Content.AssignFieldToFolder(folderId, metadataTypeId , false, false);
                Content.DeactivateMetadataToFolder(folderId, new long[] { metadataTypeId });
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Returns the specified folder information
        /// </summary>
        /// <param name="folderId"></param>
        /// <param name="returnChildProperties">If the folder has child folders and returnChildProperties is set
        ///  to true, returns the both folder and child information</param>
        /// <returns></returns>
        public FolderData GetItem(long folderId, bool returnChildProperties=false)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                FolderCriteria criteria = new FolderCriteria();

                
                criteria.AddFilter(FolderProperty.Id, CriteriaFilterOperator.EqualTo, folderId);
                // Only folders whose Type is 0 or 1 are returned, so other folder types read as
                // null here even when the id exists.
                criteria.AddFilter(FolderProperty.Type, CriteriaFilterOperator.In, new int[] { 0, 1 });
                // When true, GetList fills flags, children, taxonomy, breadcrumb, metadata,
                // templates, default template and XML configurations.
                criteria.ReturnChildProperties = returnChildProperties;
                List<FolderData> list = this.GetList(criteria);
                // The first match is returned, or null when none is found.
                if (list.Count > 0)
                {
                    return list[0];
                }

                return null;
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
            
        }

        /// <summary>
        /// Get the folders and childrens without any filteration 
        /// (Need till get Data Library folders with permission)
        /// For ex: Folders are allow only for admin users
        /// </summary>
        /// <param name="folderId"></param>
        /// <returns></returns>
        public FolderData GetTree(long folderId)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // Both flags are fixed to true, so the branch below always runs.
                bool ignorePermission = true;
                bool returnChildProperties = true;

                FolderCriteria criteria = new FolderCriteria();
                // Unlike GetItem there is no Type filter, so any folder id is accepted.
                criteria.AddFilter(FolderProperty.Id, CriteriaFilterOperator.EqualTo, folderId);
                criteria.ReturnChildProperties = returnChildProperties;
                List<FolderData> list = this.GetList(criteria);
                if (list.Count > 0)
                {
                    FolderData fdata = list[0];
                    if (ignorePermission)
                    {
                        // Replaces the child list that FillFolderProperties built from folderDal
                        // with the one GetChildFolders returns when told to ignore permissions.
                        fdata.ChildFolders = this.Content.GetChildFolders(fdata.Id, ignorePermission);
                    }
                    return fdata;
                }

                return null;
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
            
        }
        /// <summary>
        ///  Gets list of folders. Returns the child property if the ReturnChildProperties set to true
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<FolderData> GetList(Criteria<FolderProperty> criteria)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // A null result from the data layer is returned unchanged.
                List<FolderData> fdata = folderDal.GetList(criteria);
                if (fdata != null)
                {
                    // Enrichment happens only when the criteria is really a FolderCriteria with
                    // ReturnChildProperties set; a plain Criteria<FolderProperty> returns bare
                    // rows. Each enriched result costs several more content calls.
                    FolderCriteria fcriteria = criteria as FolderCriteria;
                    if (fcriteria != null && fcriteria.ReturnChildProperties)
                    {
                        fdata.ForEach(m => { FillFolderProperties(m); });
                   }
                }
                return fdata;
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }
        /// <summary>
        /// Explicit interface member. criteria is never reassigned, so the caller's reference comes
        /// back unchanged.
        /// </summary>
        List<FolderData> IFolderManager.GetListRef(ref Criteria<FolderProperty> criteria)
        {
            return this.GetList(criteria);
        }

        public bool IsCommunityFolder(long folderId)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // Straight pass-through with logging added.
                return Content.IsCommunityFolder(folderId);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }
        /// <summary>
        /// Fills the child properties of the folder.
        /// Only used if ReturnChildProperties is true.
        /// </summary>
        /// <param name="fdata"></param>
        /// <returns></returns>
        private FolderData FillFolderProperties(FolderData fdata)
        {

                // Flags are set only for a non-null definition with a nonzero ID; otherwise any
                // FolderFlags the row already had stay.
                FolderFlagDefData flagDef = ekContent.GetDefaultFolderFlagDef(fdata.Id);
                if (flagDef != null && flagDef.ID != 0)
                {
                    fdata.FolderFlags = (FolderFlagDefData[])new FolderFlagDefData[1] { flagDef };
                }

                if (fdata.HasChildren)
                {
                    // Children are read straight from folderDal rather than GetList, so they come
                    // back without their own child properties and the walk stops at one level.
                    FolderCriteria criteria = new FolderCriteria();
                    criteria.AddFilter(FolderProperty.ParentId, CriteriaFilterOperator.EqualTo, fdata.Id);
                    // For folder 0, this filter keeps it out of its own child list, which a
                    // ParentId of 0 alone would admit if folder 0's parent id is 0.
                    if (fdata.Id == 0)
                    {
                        criteria.AddFilter(FolderProperty.Id, CriteriaFilterOperator.NotEqualTo, 0);
                    }
                    List<FolderData> cdata = folderDal.GetList(criteria);
                    if ((cdata != null) && (cdata.Count > 0))
                        fdata.ChildFolders = cdata.ToArray();
                }
                // Each lookup from here on sets its property only when it returns a non-empty
                // result, so an empty answer leaves the existing value in place.
                TaxonomyBaseData[] fTaxonomy = ekContent.GetAllFolderTaxonomy(fdata.Id);
                if (fTaxonomy != null && fTaxonomy.Length > 0)
                {
                    fdata.FolderTaxonomy = fTaxonomy;
                }

                SitemapPath[] fSitemapPath = ekContent.GetFolderBreadcrumbPath(fdata.Id, true);
                if (fSitemapPath !=null && fSitemapPath.Length >0)
                {
                    fdata.SitemapPath = fSitemapPath;
                }
                List<ContentMetaData> _folderMetadataDefinitionList = ekContent.GetMetadataByFolder(fdata.Id);
                if (_folderMetadataDefinitionList != null && _folderMetadataDefinitionList.Count > 0)
                    fdata.FolderMetadata = _folderMetadataDefinitionList.ToArray();

                TemplateData[] _folderTemplateDefinitionList = ekContent.GetEnabledTemplatesByFolder(fdata.Id);
                if (_folderTemplateDefinitionList != null && _folderTemplateDefinitionList.Length >0)
                    fdata.FolderTemplates = _folderTemplateDefinitionList;

                // Unlike the other lookups, TemplateId is set unconditionally, so this call must
                // return an object; a null result raises NullReferenceException.
                TemplateData t = ekContent.GetTemplateByFolderID(fdata.Id);
                fdata.TemplateId = t.Id;

                XmlConfigData[] _folderXMLDefinition = ekContent.GetEnabledXmlConfigsByFolder(fdata.Id);
                if (_folderXMLDefinition != null && _folderXMLDefinition.Length > 0)
                    fdata.XmlConfiguration = _folderXMLDefinition;

            return fdata;
        }

        /// <summary>
        /// Same effect as EnableTaxonomy: the same permission check and the same
        /// UpdateFolderTaxonomies call.
        /// </summary>
        [Obsolete("This property was deprecated in 8.5. Use FolderManager.EnableTaxonomy", false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void AllowTaxonomy(long folderId, List<long> taxonomyIdList)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            ReadUserPermission(folderId);
            try
            {
                // The given list is passed as it is; DisableTaxonomy calls the same method with
                // the whole remaining set of ids.
                ekContent.UpdateFolderTaxonomies(folderId, taxonomyIdList);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Requires admin, the Admins group or EditFolders on the folder, then hands the whole id
        /// list to UpdateFolderTaxonomies.
        /// </summary>
        public void EnableTaxonomy(long folderId, List<long> taxonomyIdList)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            ReadUserPermission(folderId);
            try
            {
                ekContent.UpdateFolderTaxonomies(folderId, taxonomyIdList);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Same body as DisableTaxonomy.
        /// </summary>
        [Obsolete("This property was deprecated in 8.5. Use FolderManager.DisableTaxonomy", false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void UnallowTaxonomy(long folderId, long taxonomyId)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            ReadUserPermission(folderId);
            try
            {
                List<TaxonomyBaseData> list = GetAssignedTaxonomy(folderId);
                if (list != null)
                {
                    List<long> arr = list.ConvertAll<long>(t => t.Id);
                    arr.RemoveAll(id => id == taxonomyId);
                    FolderData fdata = GetItem(folderId, false);
                    if (fdata != null)
                    {
                        ekContent.UpdateFolderTaxonomies(folderId, arr);
                    }
                }
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Writes back the current assignment minus one id. Example: with [3, 7, 9] assigned,
        /// taxonomyId 7 writes [3, 9], while taxonomyId 4 writes [3, 7, 9] back unchanged.
        /// </summary>
        public void DisableTaxonomy(long folderId, long taxonomyId)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            ReadUserPermission(folderId);
            try
            {
                List<TaxonomyBaseData> list = GetAssignedTaxonomy(folderId);
                // A null taxonomy array means nothing is written; an empty list still leads to a
                // write of an empty list.
                if (list != null)
                {
                    List<long> arr = list.ConvertAll<long>(t => t.Id);
                    arr.RemoveAll(id => id == taxonomyId);
                    // The write happens only when GetItem finds the folder under its Id and type
                    // filter.
                    FolderData fdata = GetItem(folderId, false);
                    if (fdata != null)
                    {
                        ekContent.UpdateFolderTaxonomies(folderId, arr);
                    }
                }
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Guarded by a role check for taxonomy management rather than a folder right, so no rights
        /// on folderId itself are checked.
        /// </summary>
        public void LinkTaxonomy(long folderId, long taxonomyId)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            ReadUserPermissionForTaxonomy();
            try
            {
                // SyncIdList is a string holding one folder id, and the taxonomy language comes
                // from the current request.
                TaxonomySyncRequest req = new TaxonomySyncRequest()
                {
                    SyncIdList = folderId.ToString(),
                    TaxonomyId = taxonomyId,
                    TaxonomyLanguage = RequestInformation.ContentLanguage
                };
                ekContent.AddTaxonomySyncFolder(req);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        public void UnlinkTaxonomy(long folderId, long taxonomyId)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            ReadUserPermissionForTaxonomy();
            try
            {
                TaxonomySyncRequest req = new TaxonomySyncRequest()
                {
                    SyncIdList = folderId.ToString(),
                    TaxonomyId = taxonomyId,
                    TaxonomyLanguage = RequestInformation.ContentLanguage
                };
                // Same request shape as LinkTaxonomy, but sent through the base Content rather
                // than ekContent.
                Content.RemoveTaxonomyFolder(req);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        public void UnAssignTemplate(long folderId, long templateId)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            // Allows administrators, the Admins group, EditFolders on the folder, or the Editor
            // role.
            ReadUserPermissionForTemplate(folderId);
            try
            {
                FolderData obj = new FolderData();
                // Fetched with child properties so TemplateId holds the folder's template from
                // GetTemplateByFolderID.
                obj = GetItem(folderId, true);
                // There are two refusals: an inherited template set cannot be changed here, and
                // the folder's default template cannot be removed. Example: TemplateId 12 with
                // templateId 12 throws, while templateId 15 is unassigned.
                if (obj.IsTemplateInherited == true)
                {
                    throw new Common.CmsException("Template inherited from parent., Template could not be unassigned.");
                }
                else
                {
                    if (obj.TemplateId == templateId)
                    {
                        throw new Common.CmsException("Default template could not be unassigned.");
                    }
                    else
                    {
                        ekContent.UnAssignTemplate(folderId, templateId);
                    }
                }
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }
        public List<FolderData> GetAssignedFolders(long taxonomyId)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // Goes through folderDal, so RequestInformation must be set.
                return folderDal.GetAssignedFolders(taxonomyId);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        public List<TaxonomyBaseData> GetAssignedTaxonomy(long folderId)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                List<TaxonomyBaseData> list = null;
                
                // The array is copied into a new list. A null result stays null, while an empty
                // array gives an empty list, and callers such as DisableTaxonomy treat these two
                // cases differently.
                TaxonomyBaseData[] taxonomies = ekContent.GetAllFolderTaxonomy(folderId);
                if (taxonomies != null)
                {
                    list = new List<TaxonomyBaseData>(taxonomies);
                }
                return list;
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        public List<ContentMetaData> GetAssignedMetadata(long folderId)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // No permission check, and the call goes through ekContent rather than the base
                // Content.
                return ekContent.GetMetadataByFolder(folderId);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        public void Purge(long folderId, DateTime purgeDate, bool isRecursive = false, bool includePublished = false)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            Collection col = new Collection();
            try
            {
                // Only administrators may purge, whatever their rights on the folder.
                if (!IsAllowed(0, 0, "users", "IsAdmin"))
                {
                    EkException.ThrowException(new Exception(GetMessage("com: user does not have permission")));
                }

                // DateTime.MinValue and MaxValue are refused; any other date is passed on.
                if (purgeDate == DateTime.MinValue || purgeDate == DateTime.MaxValue)
                {
                    EkException.ThrowException(new Exception("Specified purgeDate is invalid"));
                }

                // Parameters travel to the purge call in a keyed Visual Basic Collection under
                // these four keys.
                col.Add(folderId, "FolderID");
                col.Add(purgeDate, "PurgeDate");
                col.Add(isRecursive, "Recursive");
                col.Add(includePublished, "IncludePublished");

                Content.PurgeContentHitory(col);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        public void MoveFolder(long sourceFolderId, long destinationFolderId, bool breakInheritance = false)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // Admin only; folder-level rights are not consulted.
                if (!IsAllowed(0, 0, "users", "IsAdmin"))
                {
                    EkException.ThrowException(new Exception(GetMessage("com: user does not have permission")));
                }

                Content.MoveFolder(sourceFolderId, destinationFolderId, breakInheritance);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        public void CopyFolder(long sourceFolderId, long destinationFolderId, bool breakInheritance = false, bool copyItems = false)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // Both folders must be found by IsPrivatefolder, which only checks that GetItem
                // returns them.
                if (!this.IsPrivatefolder(sourceFolderId) || !this.IsPrivatefolder(destinationFolderId))
                {
                    EkException.ThrowException(new Exception(GetMessage("com: user does not have permission")));
                }
                else if (!IsAllowed(0, 0, "users", "IsAdmin")
                    && !this.IsARoleMember(EkEnumeration.CmsRoleIds.AdminsGroup)
                    && !this.IsARoleMember(EkEnumeration.CmsRoleIds.TasksAssignRoles))
                {
                    // Administrators, the Admins group and TasksAssignRoles members skip this
                    // block. The four nested tests deny only when every pairing fails, so a user
                    // passes when the source grants AddFolders or EditFolders and the destination
                    // grants AddFolders or EditFolders. Example: source EditFolders only and
                    // destination AddFolders only fails the first two tests and passes the third.
                    if (!IsAllowed(sourceFolderId, 0, "folder", "AddFolders")
                        || !IsAllowed(destinationFolderId, 0, "folder", "AddFolders"))
                    {
                        if (!IsAllowed(sourceFolderId, 0, "folder", "AddFolders")
                        || !IsAllowed(destinationFolderId, 0, "folder", "EditFolders"))
                        {
                            if (!IsAllowed(sourceFolderId, 0, "folder", "EditFolders")
                            || !IsAllowed(destinationFolderId, 0, "folder", "AddFolders"))
                            {
                                if (!IsAllowed(sourceFolderId, 0, "folder", "EditFolders")
                                || !IsAllowed(destinationFolderId, 0, "folder", "EditFolders"))
								{
									EkException.ThrowException(new Exception(GetMessage("com: user does not have permission")));
								}
								}
                        }
                    }
                }

                // breakInheritance and copyItems are forwarded unchanged.
                Content.CopyFolder(sourceFolderId, destinationFolderId, breakInheritance, copyItems);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        public List<SitemapPath> GetSitemapPath(long folderId)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // Read from folderDal, while FillFolderProperties gets its breadcrumb from
                // ekContent.
                return folderDal.GetSitemapPath(folderId);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Runs after the core record is saved. It reads the stored row for comparison, then writes
        /// permissions and templates, each only when that setting is not inherited. The XML list is
        /// written in every case.
        /// </summary>
        private void UpdateFolderProperties(FolderData fnewdatadata)
        {
            FolderCriteria dbCriteria = new FolderCriteria();
            dbCriteria.AddFilter(FolderProperty.Id, CriteriaFilterOperator.EqualTo, fnewdatadata.Id);
            // No Type filter is used here. fDBData is null when the row is not found, and that
            // skips breaking inheritance.
            List<FolderData> dbList = folderDal.GetList(dbCriteria);
            FolderData fDBData = (dbList != null && dbList.Count > 0) ? dbList[0] : null;
            if (!fnewdatadata.IsPermissionsInherited)
            {   //Folder permission handling
                Collection collReq = new Collection();
                // Inheritance is broken only on a change from inherited to not inherited; a folder
                // that already has its own permissions is not touched again.
                if (fDBData != null && fDBData.IsPermissionsInherited == true)
                {
                    collReq.Add(fnewdatadata.Id, "ItemID");
                    collReq.Add("folder", "RequestType");
                    Content.DisableItemInheritancev2_0(collReq);    //break inherit
                }
                //update approval method.
                collReq = new Collection();
                // The approval method and private setting are written on every save of a folder
                // with its own permissions.
                collReq.Add(fnewdatadata.ApprovalMethod, "ApprovalMethod");
                collReq.Add(fnewdatadata.Id, "FolderID");
                ekContent.UpdateFolderApprovalMethod(collReq);

                //Update private/public
                collReq = new Collection();
                collReq.Add(fnewdatadata.Id.ToString(), "ItemID");
                collReq.Add("folder", "RequestType");
                if (fnewdatadata.PrivateContent == false)
                {
                    ekContent.DisableItemPrivateSettingv2_0(collReq);
                }
                else
                {
                    ekContent.EnableItemPrivateSettingv2_0(collReq);       //allow to set private.
                }
            }

            if (!fnewdatadata.IsTemplateInherited)
            {   //Assigned template handling
                // The list sent holds the parent's enabled templates, then the folder's own page
                // templates not already among them, then the default template if it is in neither.
                // Example: parent [1, 2], folder templates [2, 5] and TemplateId 7 give [1, 2, 5,
                // 7]; with TemplateId 2 the list is [1, 2, 5].
                TemplateData[] parenttemplates = Content.GetEnabledTemplatesByFolder(fnewdatadata.ParentId);
                Collection childTemplates = new Collection();
                bool istempallowed = true;

                foreach (Jallavik.Cms.TemplateData parent in parenttemplates)
                {
                    childTemplates.Add(parent.Id);
                    if (fnewdatadata.TemplateId == parent.Id)
                    {
                        istempallowed = false;
                    }
                }
                
                if (fnewdatadata.FolderTemplates != null && fnewdatadata.FolderTemplates.Count() > 0)
                {
                    // Only entries whose Type is Templates and whose Id is not in the parent's
                    // list are added here.
                    foreach (Jallavik.Cms.TemplateData t in fnewdatadata.FolderTemplates.Where(x => !parenttemplates.Any((y) => x.Id == y.Id) & x.Type.Equals(EkEnumeration.TemplateType.Templates)))
                    {
                        childTemplates.Add(t.Id);
                        if (fnewdatadata.TemplateId == t.Id)
                        {
                            istempallowed = false;
                        }
                    }
                }
                // add default template if not yet included in list
                if (istempallowed == true)
                {
                    childTemplates.Add(fnewdatadata.TemplateId);
                }
                // The template list is saved before the default template link is written.
                Content.UpdateFolderTemplateList(fnewdatadata.Id, fnewdatadata.TemplateId, childTemplates);

                Collection templatePar = new Collection();
                //update default template
                templatePar.Add(fnewdatadata.TemplateId, "TemplateID");
                templatePar.Add(fnewdatadata.Id, "FolderID");
                Content.LinkTemplateToFolderv2_0(templatePar);
            }

            //Assigning xml configuration
            //If we are linking to parent configuration, then no need save xmlconfiguration details again. 
            Collection childXML = new Collection();
            // -1 is sent when XML configuration is inherited or no entry is marked default; with
            // several defaults, the last one wins.
            long childXMLDefault = -1; // default
            if (!fnewdatadata.IsXmlInherited)
            {
                if (fnewdatadata.XmlConfiguration != null)
                {
                    foreach (Jallavik.Cms.XmlConfigData config in fnewdatadata.XmlConfiguration)
                    {
                        if (config.IsDefault == true)
                        {
                            childXMLDefault = config.Id;
                        }
                        // Keyed by the id as text, so a repeated id makes Collection.Add throw
                        // ArgumentException.
                        childXML.Add(config.Id, config.Id.ToString());
                    }
                }
                // Id 0 under key "0" is present in every non-inherited list. Example: configs 4
                // (default) and 8 give {4, 8, 0} with default 4.
                if(!childXML.Contains("0"))
                    childXML.Add(0, "0");
            }
            // Called even when XML is inherited, in which case it gets an empty list and -1.
            Content.UpdateFolderXmlList(fnewdatadata.Id, childXMLDefault, childXML);
        }
        
        
        /// <summary>
        /// Returns null when the permission collection is empty. Otherwise each flag comes from its
        /// key, and it is false when the key is missing or the value is not a boolean string.
        /// </summary>
        private PermissionData GetPermissionForFolder(long folderid)
        {
            PermissionData p = null;
            Collection oCol = ekContent.CanIv2_0(folderid, "folder");
            if (oCol.Count > 0)
            {
                p = new PermissionData();
                p.CanView = GetBooleanValue(oCol, "ViewOnly");
                p.CanSeeProperty = GetBooleanValue(oCol, "SeeProperties");
                p.CanEditSummary = GetBooleanValue(oCol, "CanIEditSummary");
                p.CanEdit = GetBooleanValue(oCol, "CanIEdit");
                p.CanPreview = GetBooleanValue(oCol, "CanIPreview");
                p.CanHistory = GetBooleanValue(oCol, "CanIHistory");
                p.CanDelete = GetBooleanValue(oCol, "CanIDelete");
                p.CanRestore = GetBooleanValue(oCol, "CanIRestore");
                p.CanPublish = GetBooleanValue(oCol, "CanIPublish");
                p.CanApprove = GetBooleanValue(oCol, "CanIApprove");
                p.CanDecline = GetBooleanValue(oCol, "CanIDecline");
                p.CanEditSumit = GetBooleanValue(oCol, "CanIEditSubmitted");
                p.CanEditCollections = GetBooleanValue(oCol, "CanIEditCollections");
                p.CanBreakPending = GetBooleanValue(oCol, "BreakPending");
                p.CanMetadataComplete = GetBooleanValue(oCol, "MetadataComplete");
            }
            return p;
        }
        
        /// <summary>
        /// Returns true exactly when GetItem finds the folder, so it is false for unknown ids and
        /// for types other than 0 and 1; no privacy setting is read.
        /// </summary>
        private bool IsPrivatefolder(long folderid)
        {
            FolderData fdata = null;
            fdata = GetItem(folderid, false);
			
            if (fdata != null)
			{
				return true;
			}

			return false;
        }
        
        /// <summary>
        /// Boolean.TryParse accepts "True" or "false" in any case; a value such as "1" fails to
        /// parse and yields false.
        /// </summary>
        private bool GetBooleanValue(Collection Col, string key)
        {
            bool returnValue = false;
            if (Col.Contains(key))
            {
                Boolean.TryParse(Col[key].ToString(), out returnValue);
            }
            return returnValue;
        }

        /// <summary>
        /// Passes for administrators, the Admins group, or EditFolders on the folder; anything else
        /// throws CmsException.
        /// </summary>
        private void ReadUserPermission(long folderid)
        {
            if (IsAdmin() ||
                this.IsARoleMember(EkEnumeration.CmsRoleIds.AdminsGroup) ||
                this.IsAllowed(folderid, 0, "folder", "EditFolders") == true)
            {
                //nothing special required.
            }
            else
            {
                throw new CmsException(GetMessage("com: user does not have permission"));
            }
        }

        /// <summary>
        /// Does not depend on a folder: it accepts administrators, the Admins group or the taxonomy
        /// manager role.
        /// </summary>
        private void ReadUserPermissionForTaxonomy()
        {
            if (IsAdmin() ||
                this.IsARoleMember(EkEnumeration.CmsRoleIds.AdminsGroup) ||
                this.IsARoleMember(EkEnumeration.CmsRoleIds.TaxonomyMgr) == true)
            {
                //nothing special required.
            }
            else
            {
                throw new CmsException(GetMessage("com: user does not have permission"));
            }
        }

        /// <summary>
        /// Same as ReadUserPermission, with the Editor role added.
        /// </summary>
        private void ReadUserPermissionForTemplate(long folderid)
        {
            if (IsAdmin() ||
                this.IsARoleMember(EkEnumeration.CmsRoleIds.AdminsGroup) ||
                this.IsAllowed(folderid, 0, "folder", "EditFolders") == true ||
                this.IsARoleMember(EkEnumeration.CmsRoleIds.Editor) == true)
            {
                //nothing special required.
            }
            else
            {
                throw new CmsException(GetMessage("com: user does not have permission"));
            }
        }
        #endregion

        #region Strategy functions
        /// <summary>
        /// Loaded once per manager under the "Folder" key and then shared by every hook below.
        /// </summary>
        protected List<Jallavik.Cms.Extensibility.FolderStrategy> StrategyList
        {
            get
            {
                if (_strategyList == null)
                {
					_strategyList = Jallavik.Cms.ObjectFactory.GetStrategyList<Jallavik.Cms.Extensibility.FolderStrategy>("Folder");
                }

                return _strategyList;
            }
        }

       

        protected void OnBeforeAddFolder(FolderData folderData)
        {
            // Each strategy gets fresh CmsEventArgs. CheckCancelAction then receives the hook's
            // own name from reflection, "OnBeforeAddFolder" here, so cancellation is checked after
            // each strategy and before the next one runs.
            foreach (Jallavik.Cms.Extensibility.FolderStrategy strategy in this.StrategyList)
            {
                Jallavik.Cms.Extensibility.CmsEventArgs cea = new Jallavik.Cms.Extensibility.CmsEventArgs(folderData.Id, this.RequestInformation);
                strategy.OnBeforeAddFolder(folderData, cea);
                strategy.CheckCancelAction(MethodBase.GetCurrentMethod().Name, cea);
            }
        }

        /// <summary>
        /// After-hooks only notify; no cancel check follows them.
        /// </summary>
        protected void OnAfterAddFolder(FolderData folderData)
        {
            foreach (Jallavik.Cms.Extensibility.FolderStrategy strategy in this.StrategyList)
            {
                Jallavik.Cms.Extensibility.CmsEventArgs cea = new Jallavik.Cms.Extensibility.CmsEventArgs(folderData.Id, this.RequestInformation);
                strategy.OnAfterAddFolder(folderData, cea);
            }
        }

        /// <summary>
        /// Same before-and-after pattern for delete, keyed by the folder id alone.
        /// </summary>
        protected void OnBeforeDeleteFolder(long Id)
        {
            foreach (Jallavik.Cms.Extensibility.FolderStrategy strategy in this.StrategyList)
            {
                Jallavik.Cms.Extensibility.CmsEventArgs cea = new Jallavik.Cms.Extensibility.CmsEventArgs(Id, this.RequestInformation);
                strategy.OnBeforeDeleteFolder(Id, cea);
                strategy.CheckCancelAction(MethodBase.GetCurrentMethod().Name, cea);
            }
        }

        protected void OnAfterDeleteFolder(long Id)
        {
            foreach (Jallavik.Cms.Extensibility.FolderStrategy strategy in this.StrategyList)
            {
                Jallavik.Cms.Extensibility.CmsEventArgs cea = new Jallavik.Cms.Extensibility.CmsEventArgs(Id, this.RequestInformation);
                strategy.OnAfterDeleteFolder(Id, cea);
            }
        }

        /// <summary>
        /// Same pattern for update: a fresh CmsEventArgs for each strategy, with a cancel check
        /// after each one.
        /// </summary>
        protected void OnBeforeUpdateFolder(FolderData folderData)
        {
            foreach (Jallavik.Cms.Extensibility.FolderStrategy strategy in this.StrategyList)
            {
                Jallavik.Cms.Extensibility.CmsEventArgs cea = new Jallavik.Cms.Extensibility.CmsEventArgs(folderData.Id, this.RequestInformation);
                strategy.OnBeforeUpdateFolder(folderData, cea);
                strategy.CheckCancelAction(MethodBase.GetCurrentMethod().Name, cea);
            }
        }

        protected void OnAfterUpdateFolder(FolderData folderData)
        {
            foreach (Jallavik.Cms.Extensibility.FolderStrategy strategy in this.StrategyList)
            {
                Jallavik.Cms.Extensibility.CmsEventArgs cea = new Jallavik.Cms.Extensibility.CmsEventArgs(folderData.Id, this.RequestInformation);
                strategy.OnAfterUpdateFolder(folderData, cea);
            }
        }
        #endregion

        /// <summary>
        /// Adds folder-specific checks after the base validation; objects that are not FolderData
        /// get only the base checks.
        /// </summary>
        protected override void ValidateDataObject<T>(CmsData<T> data)
        {
            base.ValidateDataObject(data);

            MetadataTypeCriteria criteria = null;
            List<ContentMetaData> testList = null;
            FolderData fdata = data as FolderData;
            if (fdata != null)
            {
                // Folder types 1, 3 and 4 are refused, so a type-1 folder that GetItem can read
                // cannot be saved through Add or Update.
                if (fdata.FolderType == 1 ||
                    fdata.FolderType == 3 ||
                    fdata.FolderType == 4)
                {
                    throw new CmsException(GetMessage("Invalid Folder Type"));
                }

                // The parent must resolve through Content.GetFolderById; a null result rejects the
                // folder.
                if (Content.GetFolderById(fdata.ParentId) == null)
                {
                    throw new CmsException(GetMessage("Invalid Parent Id"));
                }
                
                if (!fdata.IsTemplateInherited)
                {
                    TemplateData tdata = Content.GetTemplateInfoByID(fdata.TemplateId);
                    // When not inherited, the template must exist and report the same id as
                    // TemplateId.
                    if (tdata == null || (tdata != null && tdata.Id != fdata.TemplateId))
                    {
                        throw new CmsException("Not a valid template");
                    }
                }

                if (fdata.FolderMetadata != null && fdata.FolderMetadata.Length > 0)
                {
                    // Uses the same one-query count check as AssignMetadata. Example: ids [2, 6]
                    // with only 2 known throws "Some metadata type id 6 invalid".
                    List<long> metadataTypeIds = fdata.FolderMetadata.Select(f => f.Id).ToList();
                    criteria = new MetadataTypeCriteria();
                    criteria.AddFilter(MetadataTypeProperty.Id, CriteriaFilterOperator.In, metadataTypeIds);
                    testList = Jallavik.Cms.ObjectFactory.GetMetadataTypeManager(RequestInformation).GetList(criteria);
                    if (testList.Count != metadataTypeIds.Count)
                    {
                        throw new CmsException("Some metadata type id " + String.Join(",", metadataTypeIds.Except(testList.Select(x => x.Id)).OrderBy(y => y).ToList()) + " invalid");
                    }
                }
            }

        }
    }
}
