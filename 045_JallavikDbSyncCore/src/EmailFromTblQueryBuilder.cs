/*
 * Builds SQL text that narrows a caller's select to rows whose c.email_address equals the seventh
 * semicolon-separated segment of a folder's definition 2 dynamic data, for both folder sync and
 * content sync. Both public methods append the same where exists subquery to selectStatement and
 * close it with a timestamp condition on alias t. The caller's select must therefore expose
 * aliases c and t and must not have a where clause of its own. Each method uses the _tracking
 * tables or the plain tables, depending on what EWSCompatibilityHelper reports for
 * XMLConfiguration at the site version. The folder method limits the search to a raw folder id
 * filter, and the content method to the folders of content rows matched by the content sync
 * filter.
 */
namespace Jallavik.DbSync.Core
{
    using System;

    using global::Jallavik.FileSync.Common;

    /// <summary>
    /// Serializable covers only this type and its base, and this class declares no fields of its
    /// own. The query methods depend only on their arguments and on the version exposed by the base
    /// class.
    /// </summary>
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    [QueryBuilderClass]
    [Serializable]
    public class EmailFromTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        #region Constructor

        /// <summary>
        /// Does nothing beyond handing siteVersion to the base constructor. Both generate methods
        /// later read this.Version.SiteVersion to choose their table set, so the version given here
        /// fixes which tables every query from this instance uses.
        /// </summary>
        public EmailFromTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        {
        }

        #endregion

        #region Methods

        /// <summary>
        /// Returns selectStatement followed by " where exists (...) and " and the timestamp clause
        /// for t. Within the subquery, each definition 2 value is split into segments, and
        /// row_number, partitioned by dynamic_data_id and ordered by number, labels each segment by
        /// its position. Position 7 is 'EmailFrom', and positions past 16 get a NULL label. An
        /// empty segment, as in 'a;;b', still produces a row and takes a position. folderIdFilter
        /// is pasted in twice, unchanged, inside IN ( ... ), so it must be a comma list or a
        /// subquery. An empty filter yields "IN (  )", which SQL Server rejects as a syntax error.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // A true result selects the _tracking copies of dynamic_data_tbl,
            // dynamic_definition_tbl and content_folder_tbl. A false result selects the plain
            // tables in the else branch. Apart from those table names, the two SQL texts are
            // identical.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.XMLConfiguration, this.Version.SiteVersion))
            {
                // The inner parsed query splits value_string on semicolons with the Numbers table.
                // Each n at which ';'+value_string has a ';' starts a segment that runs to the
                // next ';' in value_string+';'. For 'a;bb;c', the prefixed text ';a;bb;c' has ';'
                // at 1, 3 and 6. For n = 3, the next ';' in 'a;bb;c;' is at 5, so the length is
                // 5-3 = 2 and SUBSTRING from 4 gives 'bb'. A segment is found only if Numbers
                // holds its n, so Numbers must start at 1 and reach the prefixed length.
                return selectStatement + @" where exists
                                            (select 'x'
                                                from 
                                                (select dynamic_data_id, value_string_parsed, number, object_id, content_language, definition_object_id, 
                                                    case
                                                        when row_number() over (partition by dynamic_data_id order by number) = 1 then 'BreakInheritance'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 2 then 'NotificationType'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 3 then 'SuspendNextNotification'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 4 then 'SendNextNotification'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 5 then 'Subject'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 6 then 'URL'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 7 then 'EmailFrom'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 8 then 'FileLocation'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 9 then 'WebLocation'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 10 then 'OptOutID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 11 then 'DefaultMessageID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 12 then 'SummaryID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 13 then 'ContentID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 14 then 'UseContentTitle'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 15 then 'UnsubscribeID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 16 then 'UseContentLink'
                                                    end as label  
                                                    from 
                                                    (
                                                        SELECT ddt.id as dynamic_data_id, SUBSTRING(';'+ddt.value_string, n.number+1,
                                                            CHARINDEX(';', ddt.value_string+';', n.number)-n.number) as value_string_parsed,
                                                            n.number,
                                                            ddt.object_id, 
                                                            ddt.content_language, 
                                                            ddt.definition_object_id
                                                        FROM Numbers n WITH (NOLOCK)
                                                        cross join dynamic_data_tbl_tracking ddt
                                                        WHERE SUBSTRING(';'+ddt.value_string, n.number, 1) = ';' AND 
                                                            n.number <= LEN(';'+ddt.value_string) and ddt.definition_id = 2
                                                            and ddt.object_id IN ( " + folderIdFilter + @" )
                                                    )  as parsed
                                                )  as dynamic_data_defid2
                                                inner join dynamic_data_tbl_tracking dynda
                                                    on dynda.object_id = dynamic_data_defid2.object_id and dynda.content_language = dynamic_data_defid2.content_language
                                                inner join dynamic_definition_tbl_tracking dyndef
                                                    On dyndef.id = dynda.definition_id and dyndef.id = 1
                                                inner join content_folder_tbl_tracking cf
                                                    on cf.folder_id = dynda.object_id
                                                where 
                                                    cf.folder_id in (" + folderIdFilter + @")
                                                and 
                                                    dynamic_data_defid2.label = 'EmailFrom' and 
                                                    dynamic_data_defid2.value_string_parsed = c.email_address
                                            )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // This branch uses the same text on the plain tables, so any change to the
                // parsing, the labels or the joins must be made in both branches. The joins
                // require the folder to also have a dynamic_data row with definition_id 1, through
                // dyndef id 1, in the same content_language as the parsed row. They also require a
                // matching content_folder row. Without these, no sender matches even when the
                // seventh segment is equal.
                return selectStatement + @" where exists
                                            (select 'x'
                                                from 
                                                (select dynamic_data_id, value_string_parsed, number, object_id, content_language, definition_object_id, 
                                                    case
                                                        when row_number() over (partition by dynamic_data_id order by number) = 1 then 'BreakInheritance'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 2 then 'NotificationType'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 3 then 'SuspendNextNotification'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 4 then 'SendNextNotification'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 5 then 'Subject'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 6 then 'URL'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 7 then 'EmailFrom'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 8 then 'FileLocation'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 9 then 'WebLocation'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 10 then 'OptOutID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 11 then 'DefaultMessageID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 12 then 'SummaryID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 13 then 'ContentID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 14 then 'UseContentTitle'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 15 then 'UnsubscribeID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 16 then 'UseContentLink'
                                                    end as label  
                                                    from 
                                                    (
                                                        SELECT ddt.id as dynamic_data_id, SUBSTRING(';'+ddt.value_string, n.number+1,
                                                            CHARINDEX(';', ddt.value_string+';', n.number)-n.number) as value_string_parsed,
                                                            n.number,
                                                            ddt.object_id, 
                                                            ddt.content_language, 
                                                            ddt.definition_object_id
                                                        FROM Numbers n WITH (NOLOCK)
                                                        cross join dynamic_data_tbl ddt
                                                        WHERE SUBSTRING(';'+ddt.value_string, n.number, 1) = ';' AND 
                                                            n.number <= LEN(';'+ddt.value_string) and ddt.definition_id = 2
                                                            and ddt.object_id IN ( " + folderIdFilter + @" )
                                                    )  as parsed
                                                )  as dynamic_data_defid2
                                                inner join dynamic_data_tbl dynda
                                                    on dynda.object_id = dynamic_data_defid2.object_id and dynda.content_language = dynamic_data_defid2.content_language
                                                inner join dynamic_definition_tbl dyndef
                                                    On dyndef.id = dynda.definition_id and dyndef.id = 1
                                                inner join content_folder_tbl cf
                                                    on cf.folder_id = dynda.object_id
                                                where 
                                                    cf.folder_id in (" + folderIdFilter + @")
                                                and 
                                                    dynamic_data_defid2.label = 'EmailFrom' and 
                                                    dynamic_data_defid2.value_string_parsed = c.email_address
                                            )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Produces the same EmailFrom match as the folder method, but the set of folders comes
        /// from content rows. The folder ids are the folder_id values of content (or
        /// content_tracking) rows that satisfy the content sync filter. That filter is built by
        /// BaseSyncFilter&lt;ContentSyncFilter&gt; from template.GetIdAndLangClause() with the
        /// alias "con", and its last three arguments are null. The filter is generated twice per
        /// call: once for the IN subquery and once for the outer where. Both uses must refer to the
        /// alias con.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // The same version check as in the folder method. On true, the content table read is
            // content_tracking together with the other _tracking tables; otherwise it is content
            // and the plain tables.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.XMLConfiguration, this.Version.SiteVersion))
            {
                // The IN subquery keeps the split to folders that hold matching content, before
                // the Numbers cross join multiplies rows. The later join to con on folder_id then
                // applies the same filter again to the outer rows. The join can return one row per
                // matching content item in a folder, which does no harm because exists only tests
                // whether any row is present. The EmailFrom label and the equality with
                // c.email_address work just as in the folder query.
                return selectStatement + @" where exists
                                            (select 'x'
                                                from 
                                                (select dynamic_data_id, value_string_parsed, number, object_id, content_language, definition_object_id, 
                                                    case
                                                        when row_number() over (partition by dynamic_data_id order by number) = 1 then 'BreakInheritance'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 2 then 'NotificationType'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 3 then 'SuspendNextNotification'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 4 then 'SendNextNotification'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 5 then 'Subject'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 6 then 'URL'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 7 then 'EmailFrom'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 8 then 'FileLocation'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 9 then 'WebLocation'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 10 then 'OptOutID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 11 then 'DefaultMessageID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 12 then 'SummaryID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 13 then 'ContentID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 14 then 'UseContentTitle'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 15 then 'UnsubscribeID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 16 then 'UseContentLink'
                                                    end as label  
                                                    from 
                                                    (
                                                        SELECT ddt.id as dynamic_data_id, SUBSTRING(';'+ddt.value_string, n.number+1,
                                                            CHARINDEX(';', ddt.value_string+';', n.number)-n.number) as value_string_parsed,
                                                            n.number,
                                                            ddt.object_id, 
                                                            ddt.content_language, 
                                                            ddt.definition_object_id
                                                        FROM Numbers n WITH (NOLOCK)
                                                        cross join dynamic_data_tbl_tracking ddt
                                                        WHERE SUBSTRING(';'+ddt.value_string, n.number, 1) = ';' AND 
                                                            n.number <= LEN(';'+ddt.value_string) and ddt.definition_id = 2
                                                            and ddt.object_id IN ( SELECT con.folder_id FROM content_tracking con
                                                            WHERE ( " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @"))
                                                    )  as parsed
                                                )  as dynamic_data_defid2
                                                inner join dynamic_data_tbl_tracking dynda
                                                    on dynda.object_id = dynamic_data_defid2.object_id and dynda.content_language = dynamic_data_defid2.content_language
                                                inner join dynamic_definition_tbl_tracking dyndef
                                                    On dyndef.id = dynda.definition_id and dyndef.id = 1
                                                inner join content_folder_tbl_tracking cf
                                                    on cf.folder_id = dynda.object_id
                                                inner join content_tracking con
                                                    on con.folder_id = cf.folder_id 
                                                where 
                                                    " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                    and 
                                                        dynamic_data_defid2.label = 'EmailFrom' and 
                                                        dynamic_data_defid2.value_string_parsed = c.email_address
                                            )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // This branch is the plain-table twin of the branch above, reading content instead
                // of content_tracking and the non-tracking dynamic data, definition and folder
                // tables. Any change to the parsing, the joins or the filter calls has to be
                // repeated here to keep both paths alike.
                return selectStatement + @" where exists
                                            (select 'x'
                                                from 
                                                (select dynamic_data_id, value_string_parsed, number, object_id, content_language, definition_object_id, 
                                                    case
                                                        when row_number() over (partition by dynamic_data_id order by number) = 1 then 'BreakInheritance'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 2 then 'NotificationType'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 3 then 'SuspendNextNotification'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 4 then 'SendNextNotification'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 5 then 'Subject'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 6 then 'URL'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 7 then 'EmailFrom'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 8 then 'FileLocation'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 9 then 'WebLocation'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 10 then 'OptOutID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 11 then 'DefaultMessageID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 12 then 'SummaryID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 13 then 'ContentID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 14 then 'UseContentTitle'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 15 then 'UnsubscribeID'
                                                        when row_number() over (partition by dynamic_data_id order by number) = 16 then 'UseContentLink'
                                                    end as label  
                                                    from 
                                                    (
                                                        SELECT ddt.id as dynamic_data_id, SUBSTRING(';'+ddt.value_string, n.number+1,
                                                            CHARINDEX(';', ddt.value_string+';', n.number)-n.number) as value_string_parsed,
                                                            n.number,
                                                            ddt.object_id, 
                                                            ddt.content_language, 
                                                            ddt.definition_object_id
                                                        FROM Numbers n WITH (NOLOCK)
                                                        cross join dynamic_data_tbl ddt
                                                        WHERE SUBSTRING(';'+ddt.value_string, n.number, 1) = ';' AND 
                                                            n.number <= LEN(';'+ddt.value_string) and ddt.definition_id = 2
                                                            and ddt.object_id IN ( SELECT con.folder_id FROM content con
                                                            WHERE ( " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @"))
                                                    )  as parsed
                                                )  as dynamic_data_defid2
                                                inner join dynamic_data_tbl dynda
                                                    on dynda.object_id = dynamic_data_defid2.object_id and dynda.content_language = dynamic_data_defid2.content_language
                                                inner join dynamic_definition_tbl dyndef
                                                    On dyndef.id = dynda.definition_id and dyndef.id = 1
                                                inner join content_folder_tbl cf
                                                    on cf.folder_id = dynda.object_id
                                                inner join content con
                                                    on con.folder_id = cf.folder_id 
                                                where 
                                                    " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                    and 
                                                        dynamic_data_defid2.label = 'EmailFrom' and 
                                                        dynamic_data_defid2.value_string_parsed = c.email_address
                                            )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        #endregion
    }
}
