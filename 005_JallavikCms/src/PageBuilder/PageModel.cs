using System;
using Jallavik.Cms.BusinessObjects.ContentWorkflow;
using Jallavik.Cms.Common;
using static Jallavik.Cms.Common.EkEnumeration;
using Jallavik.Cms.Content;
using Jallavik.Cms.ContentWorkflow;
using System.Collections.Generic;

namespace Jallavik.Cms.PageBuilder
{
    /// <summary>
    /// Page-builder page and master layout operations built on EkContent.
    /// </summary>
    public class PageModel : CmsBusinessObject, IPageModel
    {
        private EkContent _ekContentInstance;

        /// <summary>
        /// Gets an instance of the <see cref="Jallavik.Cms.Content.EkContent"/> business object.
        /// </summary>
        private EkContent EkContentInstance
        {
            // EkContent is created on first use and needs RequestInformation to be set first.
            get
            {
                if (_ekContentInstance == null)
                {
                    if (RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _ekContentInstance = new EkContent(RequestInformation);
                }
                return _ekContentInstance;
            }
        }

        /// <summary>
        /// Creates a new <see cref="Jallavik.Cms.PageBuilder.PageData"/>
        /// </summary>
        /// <param name="title">The title</param>
        /// <param name="folderid">The folder id</param>
        /// <param name="aliasname">The alias name</param>
        /// <param name="languageid">The language id</param>
        /// <param name="wireframeid">The wireframe id</param>
        /// <param name="metaDataXml">The meta data as xml</param>
        /// <param name="summary">The summary</param>
        /// <param name="pageinfo">The <see cref="Jallavik.Cms.PageBuilder.PageData"/> object to return</param>
        /// <returns>True on Success.  False on Failure</returns>
        public bool CreateMasterLayout(string title, long folderid, string aliasname, int languageid, long wireframeid, string metaDataXml, string summary, out PageData pageinfo)
        {
            // The out value is set before the try so callers always receive an object, even on
            // failure.
            pageinfo = new PageData();

            try
            {
                var wireFrameManager = new WireframeModel();
                pageinfo = new PageData();

                title = this.CleanTitle(title);
                pageinfo.languageID = languageid;
                pageinfo.IsMasterLayout = true;

                //Need it to set the default MasterID within
                //ContentData to set the widget to open the correct wireframe.
                var wireframeData = wireFrameManager.FindByID(wireframeid);
                // The wireframe's template id becomes the content's template, so the page opens
                // with that wireframe.
                var templateId = wireframeData.Template.Id;

                var assetSubType = (EkEnumeration.CMSContentSubtype)CMSContentSubtype.PageMasterLayout;

                // Add the Master Layout as a page.
                pageinfo.pageID = EkContentInstance.AddContent("", "", "", "", title, "", pageinfo.ToXML(),
                                                               "", summary, languageid.ToString(), folderid,
                                                               null, null, metaDataXml, 0, 0, templateId,
                                                               EkEnumeration.CMSContentType.Content, assetSubType,
                                                               aliasname, EkEnumeration.ContentAddAction.Publish, false, false);

                //Ensures subscriptions (e.g. email alerts) are inherited from the folder.
                UpdateFolderSubscriptions(folderid, pageinfo.pageID);
                // Subscriptions are copied after the content id exists, because they are attached
                // to that id.
                pageinfo.title = title;

                //Mark master layout as content wireframe.
                var folderPath = EkContentInstance.GetFolderPath(folderid).Replace('\\', '/');
                
                //Save the Master Layout to the TemplateData object in the new WireFrame subtype.
                folderPath = folderPath + "/" + title;
                // The wireframe path is the folder path with forward slashes plus the cleaned
                // title, so its slashes were removed beforehand.
                wireFrameManager.Create(folderPath, "", "", pageinfo.pageID);

            }
            catch (Exception ex)
            {
                // Unlike Create, failures here are logged and reported as false instead of being
                // rethrown.
                EkException.LogException(ex);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Creates a new <see cref="Jallavik.Cms.PageBuilder.PageData"/>
        /// </summary>
        /// <param name="title">The title</param>
        /// <param name="folderid">The folder id</param>
        /// <param name="aliasname">The alias name</param>
        /// <param name="languageid">The language id</param>
        /// <param name="wireframeid">The wireframe id</param>
        /// <param name="metaDataXml">The meta data as xml</param>
        /// <param name="summary">The summary</param>
        /// <param name="pageinfo">The <see cref="Jallavik.Cms.PageBuilder.PageData"/> object to return</param>
        /// <param name="isAllowToSearch">Whether to show page in search results.</param>
        /// <param name="imageMeta"></param>
        /// <returns>True on Success.  False on Failure</returns>
        public bool Create(string title, long folderid, string aliasname, int languageid, long wireframeid, string metaDataXml, string summary, out PageData pageinfo, bool isAllowToSearch, string imageMeta = "")
        {
            pageinfo = new PageData();

            try
            {
                title = CleanTitle(title);
                pageinfo.languageID = languageid;

                //Need it to set the default MasterID within
                //ContentData to set the widget to open the correct wireframe.
                var wireframeData = new WireframeModel().FindByID(wireframeid);
                var templateId = wireframeData.Template.Id;
                var assetSubType = (EkEnumeration.CMSContentSubtype)CMSContentSubtype.PageBuilderPage;

                //If it's a nested master layout.
                if (wireframeData.Template.SubType == Jallavik.Cms.Common.EkEnumeration.TemplateSubType.NestedMasterLayout)
                {
                    // Only nested master layouts record their parent master layout id in the page
                    // data.
                    pageinfo.masterID = wireframeData.Template.MasterLayoutID;
                }

                pageinfo.pageID = EkContentInstance.AddContent("", "", "", "", title, "", pageinfo.ToXML(),
                                                  "", summary, languageid.ToString(), folderid, null, null,
                                                  metaDataXml, 0, 0, templateId, Jallavik.Cms.Common.EkEnumeration.CMSContentType.Content, assetSubType,
                                                  aliasname, Jallavik.Cms.Common.EkEnumeration.ContentAddAction.Publish, false, isAllowToSearch, false, 0, imageMeta);

                //Ensures subscriptions (e.g. email alerts) are inherited from the folder.
                this.UpdateFolderSubscriptions(folderid, pageinfo.pageID);
                pageinfo.title = title;

                return true;
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return false;
        }

        public void AddTaxonomyAssociation(long pageId, long[] taxonomyIds)
        {
            var taxonomyContentRequest = new TaxonomyContentRequest();
            taxonomyContentRequest.ContentId = pageId;
            // Example: ids {3, 8} give the list "3,8".
            taxonomyContentRequest.TaxonomyList = string.Join(",", Array.ConvertAll(taxonomyIds, a => a.ToString()));
			EkContentInstance.AddTaxonomyItem(taxonomyContentRequest);
        }

        /// <summary>
        /// Publish a page, using the specified workflow
        /// </summary>
        /// <param name="pageinfo">The <see cref="Jallavik.Cms.PageBuilder.PageData"/> object to publish</param>
        /// <returns>True on Success.  False on Failure</returns>
        public bool Publish(PageData pageinfo)
        {
            try
            {
                //check if content is checked out.
                if (EkContentInstance.GetContentState(pageinfo.pageID).Status == "O")
                {
                    // A checked-out page first gets the current page XML and title saved and is
                    // checked in, so the latest edit is the one published.
                    ContentEditData data = EkContentInstance.GetContentForEditing(pageinfo.pageID);

                    data.Html = pageinfo.ToXML();
                    data.Title = pageinfo.title;
                    EkContentInstance.SaveContentv2_0(data);

                    EkContentInstance.CheckIn(pageinfo.pageID, "");
                }

                //get folder inherited from
                long folderId = EkContentInstance.GetFolderIdForContentId(pageinfo.pageID);

                //check permissions
                var canIData = EkContentInstance.CanIv2_0(pageinfo.pageID, "content");

                var wmUtility = new ContentWorkflowUtilities(EkContentInstance.RequestInformation);
                // A workflow id above zero sends approval or submission through the workflow
                // manager; otherwise the content approval calls are used.
                var workflowId = wmUtility.GetInheritedWorkflowDefinitionId(pageinfo.pageID, folderId, EkContentInstance.RequestInformation.ContentLanguage) ;

                // Users who may approve publish directly; everyone else goes through submission.
                if (canIData.Contains("CanIApprove") && (bool)canIData["CanIApprove"])
                {
                    if (workflowId > 0)
                    {
                        ContentWorkflowManager.Approve(new Dictionary<string, object> { { "WorkflowDefinitionId", workflowId }, { "ContentId", pageinfo.pageID }, { "Comment", "Approve" }, { "RequestInformation", EkContentInstance.RequestInformation } });
                    }
                    else
                    {
                        EkContentInstance.Approvev2_0(pageinfo.pageID, "");
                    }
                }
                else
                {
                    // A preapproval group id above zero means a task is assigned to that group
                    // before submission.
                    long preApprovalUserGroup = Convert.ToInt64(EkContentInstance.GetFolderPreapprovalGroup(folderId)["UserGroupID"]);
                    if (preApprovalUserGroup > 0)
                    {
                        var ektask = new EkTask(RequestInformation);
                        // task title should be unique.
                        string taskTitle;
                        // The language suffix is added only for languages other than 1, which
                        // keeps task titles apart per language.
                        if (RequestInformation.ContentLanguage != 1)
                            taskTitle = pageinfo.title + pageinfo.pageID + "_Task" + RequestInformation.ContentLanguage;
                        else
                        {
                            taskTitle = pageinfo.title + pageinfo.pageID + "_Task";
                        }
                        // A task is added only when none exists for the page, so repeated
                        // publishes do not duplicate it.
                        if (!ektask.IsTaskAlreadyCreated(pageinfo.pageID))
                        {
                            ektask.TaskTitle = taskTitle;
                            ektask.AssignToUserGroupID = preApprovalUserGroup;
                            ektask.AssignedByUserID = RequestInformation.UserId.ToString();
                            ektask.State = "1";
                            ektask.ContentID = pageinfo.pageID;
                            ektask.Priority = Jallavik.Cms.Common.EkEnumeration.TaskPriority.Medium;
                            ektask.CreatedByUserID = RequestInformation.UserId;
                            ektask.ContentLanguage = RequestInformation.ContentLanguage;
                            ektask.LanguageID = RequestInformation.ContentLanguage;
                            ektask.AddTask();
                        }
                    }
                    if (workflowId > 0)
                    {
                        ContentWorkflowManager.Submit(new Dictionary<string, object> { { "WorkflowDefinitionId", workflowId }, { "ContentId", pageinfo.pageID }, { "FolderId", folderId }, { "Comment", "Submit" }, { "LanguageId", RequestInformation.ContentLanguage }, { "RequestInformation", RequestInformation }, { "ApproverId", RequestInformation.UserId }, { "TransitionName", "Approved" } });
                    }
                    else
                    {
                        //placed in pending state and available to approvers to sync
                        EkContentInstance.SubmitForPublicationv2_0(pageinfo.pageID, folderId, "");
                    }
                }

                // Associations are synced only after publication or submission has gone through.
                this.UpdateAssociations(pageinfo);
                
                return true;
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return false;
        }

        private void UpdateAssociations(PageData pageinfo)
        {
            var associations = new List<ObjectData>();
            foreach (var widget in pageinfo.Widgets)
            {
                associations.AddRange(widget.Associations);
            }
            // Keeps only the first association for each object id; later duplicates are removed.
            associations.RemoveAll(o => associations.IndexOf(o) != associations.FindIndex(d => o.ObjectId == d.ObjectId));

            var pageAssociationManager = ObjectFactory.GetPageAssociation(RequestInformation);
            pageAssociationManager.Update(pageinfo.pageID, pageinfo.languageID, associations);
        }

        /// <summary>
        /// Save a <see cref="Jallavik.Cms.PageBuilder.PageData"/>
        /// </summary>
        /// <param name="pageinfo">The <see cref="Jallavik.Cms.PageBuilder.PageData"/> object to save</param>
        /// <returns>True on Success.  False on Failure</returns>
        public bool Save(PageData pageinfo)
        {
            try
            {
                // Saves without checking the page in; CheckIn or Publish finishes the edit.
                ContentEditData data = EkContentInstance.GetContentForEditing(pageinfo.pageID);
                data.Html = pageinfo.ToXML();
                data.Title = pageinfo.title;
                EkContentInstance.SaveContentv2_0(data);
                return true;
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return false;
        }

        /// <summary>
        /// Check-in a <see cref="Jallavik.Cms.PageBuilder.PageData"/>
        /// </summary>
        /// <param name="pageinfo">The <see cref="Jallavik.Cms.PageBuilder.PageData"/> object to save</param>
        /// <returns>True on Success.  False on Failure</returns>
        public bool CheckIn(PageData pageinfo)
        {
            try
            {
                ContentEditData data = null;
                ContentData csData = null;
                csData = EkContentInstance.GetContentById(pageinfo.pageID, EkContent.ContentResultType.Published);
                // When someone else has the page checked out, ownership is taken first so the
                // check-out below can succeed.
                if ((csData != null) && (csData.UserId != RequestInformation.UserId) && (csData.Status == "O"))
                {
                    EkContentInstance.TakeOwnershipForAdminCheckIn(pageinfo.pageID);
                }

                // The page is checked out, saved and checked in in that order; checking in needs
                // the save made under the check-out.
                EkContentInstance.CheckContentOutv2_0(pageinfo.pageID);
                data = EkContentInstance.GetContentForEditing(pageinfo.pageID);
                data.Html = pageinfo.ToXML();
                EkContentInstance.SaveContentv2_0(data);
                EkContentInstance.CheckIn(pageinfo.pageID, string.Empty);

                return true;
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return false;
        }

        /// <summary>
        /// Checkout a <see cref="Jallavik.Cms.PageBuilder.PageData"/>
        /// </summary>
        /// <param name="pageinfo">The <see cref="Jallavik.Cms.PageBuilder.PageData"/> object to save</param>
        /// <returns>True on Success.  False on Failure</returns>
        public bool CheckOut(PageData pageinfo)
        {
            try
            {
                // check permissions
                var canIData = EkContentInstance.CanIv2_0(pageinfo.pageID, "content");
                // Approvers take ownership first so they can check out a page another user holds.
                if (canIData.Contains("CanIApprove") && (bool)canIData["CanIApprove"])
                {
                    EkContentInstance.TakeOwnership(pageinfo.pageID);
                }

                // The searchable flag stays 0 when it is missing or not a number.
                int contentSearchFlag = 0;
                if (canIData.Contains("IsSearchable"))
                {
                    int.TryParse(canIData["IsSearchable"].ToString(), out contentSearchFlag);
                }

                return EkContentInstance.CheckContentOutv2_0(pageinfo.pageID, contentSearchFlag);
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return false;
        }

        /// <summary>
        /// Revert a <see cref="Jallavik.Cms.PageBuilder.PageData"/>
        /// </summary>
        /// <param name="pageinfo">The <see cref="Jallavik.Cms.PageBuilder.PageData"/> object to save</param>
        /// <returns>True on Success.  False on Failure</returns>
        public bool Revert(PageData pageinfo)
        {
            try
            {
                return EkContentInstance.UndoCheckOutv2_0(pageinfo.pageID);
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return false;
        }

        /// <summary>
        /// Get a <see cref="Jallavik.Cms.PageBuilder.PageData"/>
        /// </summary>
        /// <param name="id">The id</param>
        /// <param name="pageinfo">The <see cref="Jallavik.Cms.PageBuilder.PageData"/> object to populate</param>
        /// <param name="contentdata">The <see cref="Jallavik.Cms.Common.ContentBase"/> object to populate</param>
        /// <param name="preview">True to retrieve a preview copy</param>
        /// <returns>True on Success.  False on Failure</returns>
        public bool Get(long id, out PageData pageinfo, out ContentBase contentdata, bool preview)
        {
            pageinfo = new PageData();
            contentdata = EkContentInstance.LoadContent(id, preview, EkEnumeration.CMSContentSubtype.PageBuilderPage);
            if (contentdata == null || contentdata.Id == 0)
            {
                // -1 means no content was found; 0 is set below when the stored XML could not be
                // read.
                pageinfo.pageID = -1;
                return false;
            }
            try
            {
                // Language, title and id come from the content record, not from the stored XML.
                pageinfo = PageData.Restore(contentdata.Html);
                pageinfo.languageID = contentdata.Language;

                pageinfo.title = contentdata.Title;
                pageinfo.pageID = id;
                return true;
            }
            catch (Exception ex)
            {
                pageinfo.pageID = 0;
                EkException.ThrowException(ex);
                return false;
            }
        }

        /// <summary>
        /// Get a <see cref="Jallavik.Cms.PageBuilder.PageData"/>
        /// </summary>
        /// <param name="id">The id</param>
        /// <param name="pageinfo">The <see cref="Jallavik.Cms.PageBuilder.PageData"/> object to populate</param>
        /// <param name="preview">True to retrieve a preview copy</param>
        /// <returns>True on Success.  False on Failure</returns>
        public bool Get(long id, out PageData pageinfo, bool preview)
        {
            ContentBase contentdata;
            return Get(id, out pageinfo, out contentdata, preview);
        }

        /// <summary>
        /// Delete a <see cref="Jallavik.Cms.PageBuilder.PageData"/>
        /// </summary>
        /// <param name="pageinfo">The id</param>
        /// <returns>True on Success.  False on Failure</returns>
        public bool Delete(PageData pageinfo)
        {
            try
            {
                var data = new Microsoft.VisualBasic.Collection();
                // Delete takes a collection keyed "ContentID" holding the page id.
                data.Add(pageinfo.pageID, "ContentID", null, null);

                EkContentInstance.DeleteContentv2_0(data);
                return true;
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return false;
        }

        /// <summary>
        /// Clone a <see cref="Jallavik.Cms.PageBuilder.PageData"/>
        /// </summary>
        /// <param name="input">The <see cref="Jallavik.Cms.PageBuilder.PageData"/> to clone</param>
        /// <param name="folderid">The folder id</param>
        /// <param name="aliasname">The alias name</param>
        /// <param name="languageid">The language id</param>
        /// <param name="wireframeid">The wireframe id</param>
        /// <param name="metaInfoXml">The meta data xml</param>
        /// <param name="summary">The summary of page</param>
        /// <param name="output">The <see cref="Jallavik.Cms.PageBuilder.PageData"/> object to return</param>
        /// <param name="isAllowToSearch">Whether to show page in search results.</param>
        /// <returns>True on Success.  False on Failure</returns>
        public bool Copy(PageData input, long folderid, string aliasname, int languageid, long wireframeid, string metaInfoXml, string summary, out PageData output, bool isAllowToSearch)
        {
            output = null;
            try
            {
                // Create makes the new content record; its id and title are kept and the widgets
                // then come from the source page's XML.
                Create(input.title, folderid, aliasname, languageid, wireframeid, metaInfoXml, summary, out output, isAllowToSearch);
                long newId = output.pageID;
                string newTitle = output.title;
                // Restoring from the XML gives a separate copy, so the source page object is not
                // changed.
                output = PageData.Restore(input.ToXML());
                output.pageID = newId;
                output.title = newTitle;
                Save(output);
                return true;
            }
            catch (Exception ex)
            {
                // A page that was already created is deleted again if a later step fails, so no
                // half-copied page is left.
                if (output != null && output.pageID != 0)
                {
                    Delete(output);
                }
                EkException.ThrowException(ex);
            }
            return false;
        }

        private string CleanTitle(string title)
        {
            // Removes characters that cannot appear in titles, folder paths and wireframe paths;
            // example "A/B (new)" becomes "AB new".
            title = title.Replace("<", "");
            title = title.Replace("/", "");
            title = title.Replace("|", "");
            title = title.Replace(">", "");
            title = title.Replace("*", "");
            title = title.Replace("\\", "");
            title = title.Replace("\"", "");
            title = title.Replace("(", "");
            title = title.Replace(")", "");

            return title;
        }

        /// <summary>
        /// Update subscriptions for specified folder
        /// </summary>
        /// <param name="folderID">The folder id</param>
        /// <param name="pageID">The page id</param>
        private void UpdateFolderSubscriptions(long folderID, long pageID)
        {
            SubscriptionPropertiesData subscriptionPropertiesData = null;
            Microsoft.VisualBasic.Collection subscriptionUsers = null;
            List<long> userids = new List<long>();

            long idToUpdateSubscriptionsFrom = folderID;
            // Subscriptions come from the folder the settings are inherited from, not necessarily
            // the page's own folder.
            idToUpdateSubscriptionsFrom = EkContentInstance.GetFolderInheritedFrom(folderID);

            subscriptionUsers = EkContentInstance.GetSubscriptionsForFolder(idToUpdateSubscriptionsFrom);
            subscriptionPropertiesData = EkContentInstance.GetSubscriptionPropertiesDataForFolder(idToUpdateSubscriptionsFrom);
            // With no subscribers nothing is copied, including the subscription properties.
            if (subscriptionUsers.Count > 0)
            {
                foreach (Microsoft.VisualBasic.Collection item in subscriptionUsers)
                {
                    if (item.Contains("id"))
                    {
                        userids.Add((long)item["id"]);
                    }
                }
                if (subscriptionPropertiesData != null)
                {
                    EkContentInstance.UpdateSubscriptionPropertiesForContent(pageID,
                                                                             subscriptionPropertiesData);
                }
                EkContentInstance.UpdateSubscriptionsForContent(pageID, userids);
            }
        }
    }
}
