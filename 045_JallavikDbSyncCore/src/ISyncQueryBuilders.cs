/*
 * Builds the SQL that decides which rows of several tables are copied between the source and
 * target databases, by appending a filter to a select statement the caller supplies. Each builder
 * class gets the site's version through its constructor and base class, and implements one or more
 * filter interfaces for folder, content, user-generated content, user or taxonomy sync. Most
 * methods first ask EWSCompatibilityHelper whether the ContentPreview functionality applies to
 * Version.SiteVersion. If it does, they filter against the *_tracking tables, and otherwise
 * against the plain tables. Every method ends its text with " and " or " where " followed by the
 * clause TimestampFilterClause.Generate returns for alias t, so each query also carries that
 * shared timestamp condition.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// This class is used to create queries for syncing data between the
    /// source and target databases.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class CmsAuditTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder,
                                                                    IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder
    {
        #region Constructor

        /// <summary>
        /// Passes the site version to BaseTableQueryBuilder. Each method below reads it back
        /// through Version.SiteVersion on every call to choose between the tracking and the plain
        /// table set.
        /// </summary>
        public CmsAuditTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        {
        }

        #endregion

        #region IFolderSyncQueryBuilder Members

        /// <summary>
        /// Keeps audit rows whose updated_by user owns at least one content item in the chosen
        /// folders. The link runs through the user, not through the audited entity, so the audit
        /// row itself is never compared with a folder. folderIdFilter is pasted as-is between the
        /// parentheses of an IN list, so it must be a comma-separated list holding at least one id;
        /// for example, "12,15" gives cf.folder_id in (12,15).
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // Sync needs the information in the Cms_Audit_Tbl to sync the audit trail information for entities
            // that have been changed from one folder to another. E.g. content_a moving from folder_x to folder_y.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {   
                // For a selectStatement ending in "from <table> t", the result reads "... t where
                // exists (...) and " followed by the timestamp clause for t. The select must
                // therefore end where a where clause can start and must bind the audited table as
                // t, because the fragment refers to t.updated_by.
                return selectStatement + @" where exists (select 'x' from users_tracking usr where t.updated_by = usr.user_id and exists 
                                                        (select 'x' from content_tracking con  
                                                            inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                                cf.folder_id in (" + folderIdFilter + @")
                                                            WHERE con.user_id = usr.user_id
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // Same nesting as the tracking branch, but against users, content and
            // content_folder_tbl. Keep both branches in step when changing the filter, since only
            // the version check decides which one runs.
            return selectStatement + @" where exists (select 'x' from users usr where c.updated_by = usr.user_id and exists 
                                                        (select 'x' from content con  
                                                            inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                                cf.folder_id in (" + folderIdFilter + @")
                                                            WHERE con.user_id = usr.user_id
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion

        #region IContentSyncQueryBuilder Members

        /// <summary>
        /// Keeps audit rows whose updater owns at least one content item that passes the content
        /// filter built from the template. The shared ContentSyncFilter instance builds the inner
        /// condition on alias con from the template's id-and-language clause, with null passed for
        /// both column-name arguments.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // The version check is made again in each method rather than cached, so the branch
            // always reflects Version.SiteVersion at the time of the call.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {
                // The generated content condition follows "con.user_id = usr.user_id and" inside
                // the inner EXISTS, so it must be a complete boolean expression over alias con.
                return selectStatement + @" where exists (select 'x' from users_tracking usr where t.updated_by = usr.user_id and exists 
                                                        (select 'x' from content_tracking con WHERE con.user_id = usr.user_id and 
                                                         " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", 
                                                                                                                template.GetIdAndLangClause(), null, null) + @"
                                                        )
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // Plain-table twin of the tracking branch above, with the same placement of the
            // generated content condition.
            return selectStatement + @" where exists (select 'x' from users usr where c.updated_by = usr.user_id and exists 
                                                        (select 'x' from content con WHERE con.user_id = usr.user_id and 
                                                         " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", 
                                                                                                                template.GetIdAndLangClause(), null, null) + @"
                                                        )
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion

        #region IUserGeneratedContentSyncQueryBuilder Members

        /// <summary>
        /// Applies no folder or content restriction. It only drops audit rows whose updated_by has
        /// no matching user_id in the selected users table, then adds the timestamp clause.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {
                // Uses users_tracking when ContentPreview applies to the site version.
                return selectStatement + @" where exists (select 'x' from users_tracking usr 
                                                      where t.updated_by = usr.user_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
            // Uses the plain users table for site versions where ContentPreview does not apply.
            return selectStatement + @" where exists (select 'x' from users usr 
                                                      where c.updated_by = usr.user_id)
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion

        #region IUsersSyncQueryBuilder Members

        /// <summary>
        /// Narrows audit rows to those updated by one of the given users, provided that user also
        /// exists in the users table set. userIdFilter goes verbatim into an IN list; for example,
        /// "3,7" keeps rows whose updater is user 3 or user 7.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            // The audit user_id could be an account, but we're only interested if it belongs to a user.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {
                // The user list is tested on usr.user_id inside the EXISTS, so both conditions
                // must hold for the same user row.
                return selectStatement + @" where exists (select 'x' from users_tracking usr 
                                                        where t.updated_by = usr.user_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            // Plain-table twin of the tracking branch, with the same IN-list precondition on
            // userIdFilter.
            return selectStatement + @" where exists (select 'x' from users usr 
                                                        where c.updated_by = usr.user_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion
    }

    /// <summary>
    /// This class is used to create queries for syncing data between the
    /// source and target databases.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class CommentsTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder,IUserGeneratedContentSyncQueryBuilder,   
                                                                                            IUsersSyncQueryBuilder
    {
        #region Constructor

        /// <summary>
        /// Same construction as the other builders. This builder links comment rows to users
        /// through their user_id column rather than updated_by.
        /// </summary>
        public CommentsTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        {
        }

        #endregion

        #region IFolderSyncQueryBuilder Members

        /// <summary>
        /// Keeps comment rows whose user owns content in one of the chosen folders. The user,
        /// content and folder joins sit inside a single EXISTS, so one matching combination is
        /// enough. Several matching content items do not multiply the outer rows, because EXISTS
        /// only tests whether a match exists.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // The same version check as the other builders chooses between the tracking and the
            // plain tables.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {
                // The folder limit is part of the join condition on content_folder_tbl_tracking.
                // For an inner join this keeps the same combinations as putting it in the inner
                // where.
                return selectStatement + @" where exists (select 'x' from users_tracking usr 
                                                        inner join content_tracking con on usr.user_id = con.user_id 
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where t.user_id = usr.user_id 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // Plain-table twin using users, content and content_folder_tbl.
            return selectStatement + @" where exists (select 'x' from users usr 
                                                        inner join content con on usr.user_id = con.user_id 
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where c.user_id = usr.user_id 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion

        #region IContentSyncQueryBuilder Members

        /// <summary>
        /// Keeps comment rows whose user owns at least one content item passing the template's
        /// filter. The generated condition is folded into the join on content, after "and", so it
        /// must be a complete expression over alias con.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {
                // The inner where only ties the commenter to the user row; all content filtering
                // happens in the join condition built above.
                return selectStatement + @" where exists (select 'x' from users_tracking usr 
                                                        inner join content_tracking con on usr.user_id = con.user_id and
                                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", 
                                                                                            template.GetIdAndLangClause(), null, null) + @" 
                                                        where t.user_id = usr.user_id 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // Plain-table twin of the tracking branch, with the same placement of the content
            // filter.
            return selectStatement + @" where exists (select 'x' from users usr 
                                                        inner join content con on usr.user_id = con.user_id and
                                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", 
                                                                                            template.GetIdAndLangClause(), null, null) + @" 
                                                        where c.user_id = usr.user_id 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion

        #region IUserGeneratedContentSyncQueryBuilder Members

        /// <summary>
        /// Keeps comment rows whose user_id exists in the users table set, with no folder or
        /// content restriction.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {
                // Uses users_tracking when ContentPreview applies to the site version.
                return selectStatement + @" where exists (select 'x' from users_tracking usr 
                                                      where t.user_id = usr.user_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
            // Uses the plain users table otherwise.
            return selectStatement + @" where exists (select 'x' from users usr 
                                                      where c.user_id = usr.user_id)
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion

        #region IUsersSyncQueryBuilder Members

        /// <summary>
        /// Keeps comment rows written by one of the given users who also exists in the users table
        /// set. userIdFilter must be a comma-separated id list, because it is placed inside IN ( ).
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {
                // Both the link to the comment row and the user list are tested on the same usr
                // row.
                return selectStatement + @" where exists (select 'x' from users_tracking usr 
                                                     where t.user_id = usr.user_id and
                                                     usr.user_id in (" + userIdFilter + @") 
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from users usr 
                                                     where c.user_id = usr.user_id and
                                                     usr.user_id in (" + userIdFilter + @") 
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion
    }

    /// <summary>
    /// This class is used to create queries for syncing data between the
    /// source and target databases.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class ContentRatingTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        #region Constructor

        /// <summary>
        /// Builds filters for content rating rows. These rows carry their own content id and
        /// language, so they are joined or filtered on content directly rather than through a user.
        /// </summary>
        public ContentRatingTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        {
        }

        #endregion

        #region IFolderSyncQueryBuilder Members

        /// <summary>
        /// Unlike most builders here, the folder fragment starts with inner join rather than where,
        /// so selectStatement must end right after its from clause with the rating table's alias in
        /// place. The join matches both content id and language, so a rating is kept only when that
        /// language version of the content lies in a chosen folder.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {
                // The where keyword comes only after both joins, so the timestamp clause is the
                // sole where condition, and the folder limit lives in the join on cf.folder_id in
                // (...).
                return selectStatement + @" inner join content_tracking con on con.content_id = t.content_id and 
                                                                  con.content_language = t.content_lang
                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                            cf.folder_id in (" + folderIdFilter + @")
                                        where " + TimestampFilterClause.Generate("t");
            }
            // Plain-table twin joining content and content_folder_tbl.
            return selectStatement + @" inner join content con on con.content_id = c.content_id and 
                                                                  con.content_language = c.content_lang
                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                            cf.folder_id in (" + folderIdFilter + @")
                                        where " + TimestampFilterClause.Generate("t");
        }

        #endregion

        #region IContentSyncQueryBuilder Members

        /// <summary>
        /// Applies the content filter straight to the rating row. The shared filter receives the
        /// alias plus the column names content_id and content_lang, so no EXISTS or join on the
        /// content table is built.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {
                // The generated condition follows " where " directly and is joined to the
                // timestamp clause with and, so it must stand as a complete condition on its own.
                return selectStatement + @" where " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("t", 
                                                                                                    template.GetIdAndLangClause(), 
                                                                                                    "content_id", "content_lang") + @" 
                                        and " + TimestampFilterClause.Generate("t");
            }
            // Plain-table twin of the tracking branch, built through the same four-argument
            // Generate call.
            return selectStatement + @" where " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("c", 
                                                                                                template.GetIdAndLangClause(), 
                                                                                                "content_id", "content_lang") + @" 
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion
    }

    /// <summary>
    /// This class is used to create queries for syncing data between the
    /// source and target databases.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class ContentStatisticsTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        #region Constructor

        /// <summary>
        /// Builds filters for content statistics rows. These rows identify their subject through
        /// object_type and object_id.
        /// </summary>
        public ContentStatisticsTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        {
        }

        #endregion

        #region IFolderSyncQueryBuilder Members

        /// <summary>
        /// Keeps statistics rows of object_type 0 whose object_id names a content item in one of
        /// the chosen folders. The EXISTS matches on content_id alone, with no language column, so
        /// a row is kept when any content row with that id lies in the folders.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // ObjectType 0=Content
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {
                // The object_type test sits outside the EXISTS, so rows of other types are dropped
                // before the folder lookup matters.
                return selectStatement + @" where t.object_type = 0 and
                                              exists (select 'x' from content_tracking con
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where con.content_id = t.object_id
                                                      )
                                        and " + TimestampFilterClause.Generate("t");
            }
            // Plain-table twin using content and content_folder_tbl.
            return selectStatement + @" where c.object_type = 0 and
                                              exists (select 'x' from content con
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where con.content_id = c.object_id
                                                      )
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion

        #region IContentSyncQueryBuilder Members

        /// <summary>
        /// Uses the id-only clause from GetIdClause and the three-argument Generate with column
        /// object_id. The filter is applied to the statistics row's own object_id inside an EXISTS,
        /// which also requires a content row with that id in the content table set.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // ObjectType 0=Content
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {
                // The generated condition follows "and" inside the inner where, so it must be a
                // complete boolean expression.
                return selectStatement + @" where t.object_type = 0 and 
                                              exists (select 'x' from content_tracking con
                                                         where con.content_id = t.object_id and
                                                         " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("t", 
                                                         template.GetIdClause(), "object_id") + @" 
                                                     )
                                              and " + TimestampFilterClause.Generate("t");
            }
            // Plain-table twin of the tracking branch, built through the same three-argument
            // Generate call.
            return selectStatement + @" where c.object_type = 0 and 
                                              exists (select 'x' from content con
                                                         where con.content_id = c.object_id and
                                                         " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("c", 
                                                         template.GetIdClause(), "object_id") + @" 
                                                     )
                                              and " + TimestampFilterClause.Generate("t");
        }

        #endregion
    }

    /// <summary>
    /// This class is used to create queries for syncing data between the
    /// source and target databases.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class CouponApplicationTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        #region Constructor

        /// <summary>
        /// Builds filters for coupon application rows, which name their target through ObjectType
        /// and ObjectId.
        /// </summary>
        public CouponApplicationTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        {
        }

        #endregion

        #region IFolderSyncQueryBuilder Members

        /// <summary>
        /// Keeps coupon application rows with ObjectType 1 whose ObjectId equals one of the chosen
        /// folder ids, provided that folder exists in the folder table set. Rows with any other
        /// ObjectType never pass this filter.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {
                // The ObjectType test sits inside the EXISTS, but it refers only to the outer row,
                // so it acts as a plain filter on that row.
                return selectStatement + @" where exists (select 'x' from content_folder_tbl_tracking cf 
                                                        where cf.folder_id = t.ObjectId and 
                                                              t.ObjectType = 1 and
                                                              cf.folder_id in (" + folderIdFilter + @")
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t");
            }

            // Plain-table twin using content_folder_tbl.
            return selectStatement + @" where exists (select 'x' from content_folder_tbl cf 
                                                        where cf.folder_id = c.ObjectId and 
                                                              c.ObjectType = 1 and
                                                              cf.folder_id in (" + folderIdFilter + @")
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion

        #region IContentSyncQueryBuilder Members

        /// <summary>
        /// Keeps ObjectType 1 rows whose ObjectId folder holds at least one content item passing
        /// the template's filter. For example, if the only content that passes lies in folder 40,
        /// only rows with ObjectId 40 and ObjectType 1 survive.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {
                // The content filter is folded into the join on content, after "and", so it must
                // be a complete expression over alias con.
                return selectStatement + @" where exists (select 'x' from content_folder_tbl_tracking cf 
                                                        inner join content_tracking con on con.folder_id = cf.folder_id and 
                                                                                  " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", 
                                                                                  template.GetIdAndLangClause(), null, null) + @" 
                                                        where cf.folder_id = t.ObjectId and t.ObjectType = 1
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t");
            }
            // Plain-table twin joining content_folder_tbl and content.
            return selectStatement + @" where exists (select 'x' from content_folder_tbl cf 
                                                        inner join content con on con.folder_id = cf.folder_id and 
                                                                                  " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", 
                                                                                  template.GetIdAndLangClause(), null, null) + @" 
                                                        where cf.folder_id = c.ObjectId and c.ObjectType = 1
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion
    }

    /// <summary>
    /// This class is used to create queries for syncing data between the
    /// source and target databases.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class CustomPropertyObjectTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, ITaxonomySyncQueryBuilder
    {
        #region Constructor

        /// <summary>
        /// Builds filters for custom property object rows. Folder and content sync reach them
        /// through content, and taxonomy sync through taxonomy children.
        /// </summary>
        public CustomPropertyObjectTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        {
        }

        #endregion

        #region IFolderSyncQueryBuilder Members

        /// <summary>
        /// Matches ObjectId and languageid against content_id and content_language, and only for
        /// ObjectTypeId 0. Folder sync therefore never picks rows with other ObjectTypeId values,
        /// and it keeps only the language version whose content lies in a chosen folder.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {
                // The folder limit is part of the join condition on content_folder_tbl_tracking.
                // The where clause then ties the outer row to the content row.
                return selectStatement + @" where exists (select 'x' from content_tracking con
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where t.[ObjectId] = con.content_id and 
                                                              t.languageid = con.content_language and
                                                              t.ObjectTypeId = 0 
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t");
            }

            // Plain-table twin using content and content_folder_tbl.
            return selectStatement + @" where exists (select 'x' from content con
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where c.[ObjectId] = con.content_id and 
                                                              c.languageid = con.content_language and
                                                              c.ObjectTypeId = 0 
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion

        #region IContentSyncQueryBuilder Members

        /// <summary>
        /// Puts the template filter first in the inner where and then ties the content row to the
        /// property row. The generated filter must therefore be a complete condition that can be
        /// followed by "and".
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {
                // ObjectId is bracketed in the SQL text; languageid and ObjectTypeId are not.
                return selectStatement + @" where exists (select 'x' from content_tracking con
                                                        where " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", 
                                                                  template.GetIdAndLangClause(), null, null) + @" 
                                                              and t.[ObjectId] = con.content_id 
                                                              and t.languageid = con.content_language
                                                              and t.ObjectTypeId = 0 
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t");
            }
            // Plain-table twin of the tracking branch, with the same order of conditions.
            return selectStatement + @" where exists (select 'x' from content con
                                                        where " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", 
                                                                  template.GetIdAndLangClause(), null, null) + @" 
                                                              and c.[ObjectId] = con.content_id 
                                                              and c.languageid = con.content_language
                                                              and c.ObjectTypeId = 0 
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion

        #region ITaxonomySyncQueryBuilder Members

        /// <summary>
        /// Has no version check, so it always reads taxonomy_children_tbl_Tracking. It keeps rows
        /// with ObjectTypeId 20 whose ObjectId is listed as a child of one of the given taxonomy
        /// ids in the same language. For example, filter "5" keeps a row for child 9 in language 2
        /// only if the tracking table lists 9 under 5 with language 2.
        /// </summary>
        public string GenerateTaxonomySyncQuery(string selectStatement, string taxonomyIdFilter)
        {
            // The "--" line comment sits inside the verbatim string, and the string's own line
            // break ends it. Joining these lines into one would comment out the EXISTS and the
            // timestamp clause.
            return selectStatement + @" where -- Get children of selected taxonomies
                                              exists (select 'x' from taxonomy_children_tbl_Tracking tct
                                                        where tct.taxonomy_child_id = t.[ObjectId] 
                                                        and tct.taxonomy_id IN (" + taxonomyIdFilter + @") and 
                                                              t.languageid = tct.taxonomy_language_id and
                                                              t.ObjectTypeId = 20 
                                                     )	 
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion
    }

    /// <summary>
    /// This class is used to create queries for syncing data between the
    /// source and target databases.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class CustomPropertyTblQueryBuilder : BaseTableQueryBuilder, ITaxonomySyncQueryBuilder
    {
        #region Constructor

        /// <summary>
        /// Builds the taxonomy filter for custom property rows, which are reached only through
        /// their object rows.
        /// </summary>
        public CustomPropertyTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        {
        }

        #endregion

        #region ITaxonomySyncQueryBuilder Members

        /// <summary>
        /// Property rows carry no object id, so they are reached through
        /// CustomPropertyObject_tbl_Tracking. A row is kept when some object row with the same
        /// PropertyId and LanguageId and ObjectTypeId 20 points at a child of one of the given
        /// taxonomies in that language.
        /// </summary>
        public string GenerateTaxonomySyncQuery(string selectStatement, string taxonomyIdFilter)
        {
            // The same "--" comment rule applies here: the line break after it must stay.
            // taxonomyIdFilter goes verbatim into the IN list.
            return selectStatement + @" where -- Get children of selected taxonomies
                                              exists (select 'x' from CustomPropertyObject_tbl_Tracking cpo
                                                        inner join taxonomy_children_tbl_Tracking tct on cpo.ObjectId = tct.taxonomy_child_id 
                                                        and tct.taxonomy_language_id = cpo.LanguageId  and cpo.ObjectTypeId = 20
                                                        where tct.taxonomy_id IN (" + taxonomyIdFilter + @") and cpo.PropertyId = t.PropertyId and cpo.LanguageId  = t.LanguageId
                                                     )	 
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion
    }

    /// <summary>
    /// This class is used to create queries for syncing data between the
    /// source and target databases.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class CustomPropertyValueTblQueryBuilder : BaseTableQueryBuilder, ITaxonomySyncQueryBuilder
    {
        #region Constructor

        /// <summary>
        /// Builds the taxonomy filter for custom property value rows, using the same object-row
        /// route as CustomPropertyTblQueryBuilder.
        /// </summary>
        public CustomPropertyValueTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        {
        }

        #endregion

        #region ITaxonomySyncQueryBuilder Members

        /// <summary>
        /// The generated text is identical to CustomPropertyTblQueryBuilder's, so rows of this
        /// table are matched by their own PropertyId and LanguageId under alias t.
        /// </summary>
        public string GenerateTaxonomySyncQuery(string selectStatement, string taxonomyIdFilter)
        {
            // No version check applies here either, so the tracking tables are read in every case.
            return selectStatement + @" where -- Get children of selected taxonomies
                                              exists (select 'x' from CustomPropertyObject_tbl_Tracking cpo
                                                        inner join taxonomy_children_tbl_Tracking tct on cpo.ObjectId = tct.taxonomy_child_id 
                                                        and tct.taxonomy_language_id = cpo.LanguageId  and cpo.ObjectTypeId = 20
                                                        where tct.taxonomy_id IN (" + taxonomyIdFilter + @") and cpo.PropertyId = t.PropertyId and cpo.LanguageId  = t.LanguageId
                                                     )	 
                                        and " + TimestampFilterClause.Generate("t");
        }

        #endregion
    }

    /// <summary>
    /// This class is used to create queries for syncing data between the
    /// source and target databases.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class DynamicDefinitionTblQueryBuilder : BaseTableQueryBuilder, IUsersSyncQueryBuilder
    {
        #region Constructor

        /// <summary>
        /// Builds the user filter for dynamic definition rows, which are linked to users through
        /// dynamic data rows.
        /// </summary>
        public DynamicDefinitionTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        {
        }

        #endregion

        #region IUsersSyncQueryBuilder Members

        /// <summary>
        /// Keeps definition rows whose id is used by a dynamic data row with definition_object_id 2
        /// whose object_id is one of the given users present in the users table set. A definition
        /// used by several such data rows is still returned once per source row, because EXISTS
        /// only tests whether a match exists.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ContentPreview, Version.SiteVersion))
            {
                // The inner join ties dynamic data object_id to a user id, so the data rows are
                // reached through the user list rather than through content.
                return selectStatement + @" where exists (select 'x' from dynamic_data_tbl_tracking ddt inner join users_tracking u on ddt.object_id = u.user_id 
                                                        where ddt.definition_object_id = 2 
                                                        and u.user_id in (" + userIdFilter + @") and ddt.definition_id =  t.id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            // Plain-table twin using dynamic_data_tbl and users. Like the tracking branch, it
            // compares definition_id with t.id.
            return selectStatement + @" where exists (select 'x' from dynamic_data_tbl ddt inner join users u on ddt.object_id = u.user_id 
                                                        where ddt.definition_object_id = 2 
                                                        and u.user_id in (" + userIdFilter + @") and ddt.definition_id =  t.id					                                    
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        } 

        #endregion
    }
}
