/*
 * Presents synchronization conflicts for review. The conflict list is split by type into user,
 * folder, email and metadata lists for the view. Conflicts can be marked reviewed through
 * Relationship, and affected users can be emailed a localized notice when site messaging is
 * enabled.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Sync.Client;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Sync.Presenters
{
    public class SyncReviewPresenter
    {
        private ISyncConflictReviewView _view;
        private SiteAPI _siteApi;
        
        public SyncReviewPresenter(ISyncConflictReviewView view)
        {
            _siteApi = new SiteAPI();
            _view = view;
        }

        public void IntializeView()
        {
            var conflicts = Relationship.GetSynchronizationConflicts();

            // Each list holds only conflicts of one type; a conflict of any other SyncConflictType
            // appears in none of the four.
            _view.UserConflicts = conflicts.FindAll(IsUserObjectType);
            _view.FolderConflicts = conflicts.FindAll(IsFolderObjectType);
            _view.EmailConflicts = conflicts.FindAll(IsEmailObjectType);
            _view.MetadataConflicts = conflicts.FindAll(IsMetadataObjectType);
            _view.Bind();
        }

        public void MarkConflictsReviewed(List<ConflictReviewData> conflicts)
        {
            Relationship.MarkConflictsReviewed(conflicts);
        }

        public void EmailAffectedUsers(List<ConflictReviewData> conflicts)
        {
            UserAPI userApi = new UserAPI();
            var variables = _siteApi.EkSiteRef.GetSiteVariables();

            // Mail goes out only when the EnableMessaging site variable's string form is exactly
            // "1"; otherwise the method does nothing.
            if (variables["EnableMessaging"].ToString() == "1")
            {
                foreach (var conflict in conflicts)
                {
                    // The conflict's ObjectId is used as a user id; users who are not found or
                    // have no email address are skipped.
                    var user = userApi.GetUserById(conflict.ObjectId, false, false);
                    if (user != null && !string.IsNullOrEmpty(user.Email))
                    {
                        // A new mail service is built for each recipient, so each message is sent
                        // separately.
                        EkMailService mailService = new EkMailService(_siteApi.RequestInformationRef);

                        mailService.MailTo = user.Email;
                        mailService.MailFrom = variables["SystemEmail"].ToString();
                        mailService.MailSubject = _siteApi.EkMsgRef.GetMessage("lbl sync conflict email subject");
                        // The localized body is a format string whose {0} receives the username.
                        mailService.MailBodyText = string.Format(_siteApi.EkMsgRef.GetMessage("lbl sync conflict email body"), user.Username);

                        mailService.SendMail();
                    }
                }
            }
        }
        
        private bool IsUserObjectType(ConflictReviewData match)
        {
            return match.Type == Jallavik.FileSync.Common.SyncConflictType.User;
        }

        private bool IsFolderObjectType(ConflictReviewData match)
        {
            return match.Type == Jallavik.FileSync.Common.SyncConflictType.Folder;            
        }

        private bool IsMetadataObjectType(ConflictReviewData match)
        {
            return match.Type == Jallavik.FileSync.Common.SyncConflictType.Metadata;            
        }

        private bool IsEmailObjectType(ConflictReviewData match)
        {
            return match.Type == Jallavik.FileSync.Common.SyncConflictType.Email;
        }
    }
}
