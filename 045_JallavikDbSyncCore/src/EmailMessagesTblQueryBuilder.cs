/*
 * Builds SQL that keeps rows of the outer table t only when a notification setting names their
 * emailmessages_id in their message_language. There are two scopes: one limited to a list of
 * folder ids, and one limited to the folders of content picked by a content filter. Each method
 * appends a correlated EXISTS subquery to the caller's select statement and ANDs on the timestamp
 * clause for t. The subquery splits the semicolon-separated value_string of dynamic data rows with
 * definition_id 2 into numbered fields. It then keeps only the fields labelled OptOutID,
 * DefaultMessageID or UnsubscribeID. The site version held by the base class decides whether the
 * _tracking tables or the base tables are read.
 */
namespace Jallavik.DbSync.Core
{
    using System;
    using System.Linq;
    using Jallavik.FileSync.Common;

    /// <summary>
    /// Query builder for EmailMessages table.
    /// </summary>
   [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    [QueryBuilderClass]
    public class EmailMessagesTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="EmailMessagesTblQueryBuilder"/> class.
        /// </summary>
        /// <param name="siteVersion">The site version.</param>
        public EmailMessagesTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        {
        }

        /// <summary>
        /// The notification specific fields from the dynamic_data_define table
        /// are stored in the value_string field separated by a semi colon.
        /// that has to be parsed to return the email message associated with
        /// the notification tracked folder.
        /// </summary>
        /// <param name="selectStatement">The select statement.</param>
        /// <param name="folderIdFilter">The folder id filter clause.</param>
        /// <returns>The query.</returns>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // The site version passed to the constructor picks the branch. When IsCompatible
            // accepts it for v85EWS, every table in the subquery is its _tracking copy
            // (dynamic_data_tbl_tracking, dynamic_definition_tbl_tracking,
            // content_folder_tbl_tracking). Otherwise the same query runs against
            // dynamic_data_tbl, dynamic_definition_tbl and content_folder_tbl. The two texts
            // differ only in these table names, so any change to the SQL has to be made in both.
            // folderIdFilter is inserted verbatim inside IN ( ) twice, so it must be text that is
            // valid there.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.v85EWS, Version.SiteVersion))
            {
                // The innermost select cross joins Numbers with the definition_id 2 rows of the
                // filtered folders. It keeps each n at which ';'+value_string holds a semicolon,
                // and each such n starts one field. For value_string 'a;b;c' the padded text is
                // ';a;b;c', so n is 1, 3 and 5. At n = 3, CHARINDEX finds ';' at 4 in 'a;b;c;',
                // giving length 4 - 3 = 1, and SUBSTRING(';a;b;c', 4, 1) returns 'b'. The ';'
                // appended to value_string lets the last field end. An empty field yields an empty
                // string. Fields exist only for positions present in Numbers.
                return selectStatement + " where exists\r\n" +
                                        "                                            (select 'x'\r\n" +
                                        "                                                from \r\n" +
                                        "                                                (select dynamic_data_id, value_string_parsed, number, object_id, content_language, definition_object_id, \r\n" +
                                        "                                                    case\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 1 then 'BreakInheritance'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 2 then 'NotificationType'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 3 then 'SuspendNextNotification'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 4 then 'SendNextNotification'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 5 then 'Subject'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 6 then 'URL'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 7 then 'EmailFrom'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 8 then 'FileLocation'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 9 then 'WebLocation'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 10 then 'OptOutID'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 11 then 'DefaultMessageID'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 12 then 'SummaryID'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 13 then 'ContentID'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 14 then 'UseContentTitle'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 15 then 'UnsubscribeID'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 16 then 'UseContentLink'\r\n" +
                                        "                                                    end as label  \r\n" +
                                        "                                                    from \r\n" +
                                        "                                                    (\r\n" +
                                        "                                                        SELECT ddt.id as dynamic_data_id, SUBSTRING(';'+ddt.value_string, n.number+1,\r\n" +
                                        "                                                            CHARINDEX(';', ddt.value_string+';', n.number)-n.number) as value_string_parsed,\r\n" +
                                        "                                                            n.number,\r\n" +
                                        "                                                            ddt.object_id, \r\n" +
                                        "                                                            ddt.content_language, \r\n" +
                                        "                                                            ddt.definition_object_id\r\n" +
                                        "                                                        FROM Numbers n WITH (NOLOCK)\r\n" +
                                        "                                                        cross join dynamic_data_tbl_tracking ddt\r\n" +
                                        "                                                        WHERE SUBSTRING(';'+ddt.value_string, n.number, 1) = ';' AND \r\n" +
                                        "                                                            n.number <= LEN(';'+ddt.value_string) and ddt.definition_id = 2\r\n" +
                                        "                                                            and ddt.object_id IN ( " + folderIdFilter + " )\r\n" +
                                        "                                                    )  as parsed\r\n" +
                                        "                                                )  as dynamic_data_defid2\r\n" +
                                        "                                                inner join dynamic_data_tbl_tracking dynda\r\n" +
                                        "                                                    on dynda.object_id = dynamic_data_defid2.object_id and dynda.content_language = dynamic_data_defid2.content_language\r\n" +
                                        "                                                inner join dynamic_definition_tbl_tracking dyndef\r\n" +
                                        "                                                    On dyndef.id = dynda.definition_id and dyndef.id = 1\r\n" +
                                        "                                                inner join content_folder_tbl_tracking cf\r\n" +
                                        "                                                    on cf.folder_id = dynda.object_id \r\n" +
                                        "                                                where \r\n" +
                                        "                                                    cf.folder_id in (" + folderIdFilter + ")\r\n" +
                                        "                                                and \r\n" +
                                        "                                                    dynamic_data_defid2.label in ('OptOutID', 'DefaultMessageID', 'UnsubscribeID') and \r\n" +
                                        "                                                    dynamic_data_defid2.value_string_parsed = t.emailmessages_id and dynamic_data_defid2.content_language = t.message_language\r\n" +
                                        "                                            )\r\n" +
                                        "                                        and " +
                                        TimestampFilterClause.Generate("t");
            }
            else
            {
                // row_number over each dynamic_data_id, ordered by n, turns the field positions
                // into ordinals 1 to 16 and names them. A seventeenth or later field gets a NULL
                // label and can never match. Only ordinals 10, 11 and 15 are compared with
                // t.emailmessages_id, and the field must share t.message_language. The parsed row
                // also needs a dynamic data row of definition id 1 for the same object and
                // language, reached through the definition table. The folder must be in
                // content_folder_tbl, and the folder list is applied both before splitting and
                // again on cf.folder_id.
                return selectStatement + " where exists\r\n" +
                                        "                                            (select 'x'\r\n" +
                                        "                                                from \r\n" +
                                        "                                                (select dynamic_data_id, value_string_parsed, number, object_id, content_language, definition_object_id, \r\n" +
        		        "                                                    case\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 1 then 'BreakInheritance'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 2 then 'NotificationType'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 3 then 'SuspendNextNotification'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 4 then 'SendNextNotification'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 5 then 'Subject'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 6 then 'URL'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 7 then 'EmailFrom'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 8 then 'FileLocation'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 9 then 'WebLocation'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 10 then 'OptOutID'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 11 then 'DefaultMessageID'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 12 then 'SummaryID'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 13 then 'ContentID'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 14 then 'UseContentTitle'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 15 then 'UnsubscribeID'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 16 then 'UseContentLink'\r\n" +
        		                "                                                    end as label  \r\n" +
        		                "                                                    from \r\n" +
        		                "                                                    (\r\n" +
                                        "                                                        SELECT ddt.id as dynamic_data_id, SUBSTRING(';'+ddt.value_string, n.number+1,\r\n" +
        		                "                                                            CHARINDEX(';', ddt.value_string+';', n.number)-n.number) as value_string_parsed,\r\n" +
        		                "                                                            n.number,\r\n" +
        		                "                                                            ddt.object_id, \r\n" +
        		                "                                                            ddt.content_language, \r\n" +
        		                "                                                            ddt.definition_object_id\r\n" +
        		                "                                                        FROM Numbers n WITH (NOLOCK)\r\n" +
        		                "                                                        cross join dynamic_data_tbl ddt\r\n" +
        		                "                                                        WHERE SUBSTRING(';'+ddt.value_string, n.number, 1) = ';' AND \r\n" +
        		                "                                                            n.number <= LEN(';'+ddt.value_string) and ddt.definition_id = 2\r\n" +
                                        "                                                            and ddt.object_id IN ( " + folderIdFilter + " )\r\n" +
        		                "                                                    )  as parsed\r\n" +
                                        "                                                )  as dynamic_data_defid2\r\n" +
                                        "                                                inner join dynamic_data_tbl dynda\r\n" +
                                        "                                                    on dynda.object_id = dynamic_data_defid2.object_id and dynda.content_language = dynamic_data_defid2.content_language\r\n" +
                                        "                                                inner join dynamic_definition_tbl dyndef\r\n" +
                                        "                                                    On dyndef.id = dynda.definition_id and dyndef.id = 1\r\n" +
                                        "                                                inner join content_folder_tbl cf\r\n" +
                                        "                                                    on cf.folder_id = dynda.object_id \r\n" +
                                        "                                                where \r\n" +
                                        "                                                    cf.folder_id in (" + folderIdFilter + ")\r\n" +
                                        "                                                and \r\n" +
                                        "                                                    dynamic_data_defid2.label in ('OptOutID', 'DefaultMessageID', 'UnsubscribeID') and \r\n" +
                                        "                                                    dynamic_data_defid2.value_string_parsed = t.emailmessages_id and dynamic_data_defid2.content_language = t.message_language\r\n" +
                                        "                                            )\r\n" +
                                        "                                        and " +
                                        TimestampFilterClause.Generate("t");
            
            }
            
        }

        /// <summary>
        /// The notification specific fields from the dynamic_data_define table
        /// are stored in the value_string field separated by a semi colon.
        /// that has to be parsed to return the email message associated with
        /// the notification content_tracking record for changed content.
        /// </summary>
        /// <param name="selectStatement">The select statement</param>
        /// <param name="template">The template.</param>
        /// <returns>The query.</returns>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {

            // Same version test as the folder query: a passing site version reads content_tracking
            // and the other _tracking tables, and any other version reads content and the base
            // tables. The content condition comes from
            // BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate for alias con and
            // template.GetIdAndLangClause(). It is generated twice per call, once for each place
            // it is used.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.v85EWS, Version.SiteVersion))
            {

                // Here the folders come from the content rows that meet the generated con
                // condition rather than from a folder list. They are used first in the IN subquery
                // that limits which dynamic data rows are split. They are used again through the
                // join of content_folder_tbl_tracking to content_tracking, whose WHERE repeats the
                // condition. Because the test is EXISTS, several matching content rows in one
                // folder do not duplicate the outer row. The splitting, the 16 labels and the
                // match against t.emailmessages_id and t.message_language are the same as in
                // GenerateFolderSyncQuery.
                return selectStatement + " where exists\r\n" +
                                        "                                            (select 'x'\r\n" +
                                        "                                                from \r\n" +
                                        "                                                (select dynamic_data_id, value_string_parsed, number, object_id, content_language, definition_object_id, \r\n" +
                                        "                                                    case\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 1 then 'BreakInheritance'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 2 then 'NotificationType'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 3 then 'SuspendNextNotification'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 4 then 'SendNextNotification'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 5 then 'Subject'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 6 then 'URL'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 7 then 'EmailFrom'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 8 then 'FileLocation'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 9 then 'WebLocation'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 10 then 'OptOutID'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 11 then 'DefaultMessageID'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 12 then 'SummaryID'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 13 then 'ContentID'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 14 then 'UseContentTitle'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 15 then 'UnsubscribeID'\r\n" +
                                        "                                                        when row_number() over (partition by dynamic_data_id order by number) = 16 then 'UseContentLink'\r\n" +
                                        "                                                    end as label  \r\n" +
                                        "                                                    from \r\n" +
                                        "                                                    (\r\n" +
                                        "                                                        SELECT ddt.id as dynamic_data_id, SUBSTRING(';'+ddt.value_string, n.number+1,\r\n" +
                                        "                                                            CHARINDEX(';', ddt.value_string+';', n.number)-n.number) as value_string_parsed,\r\n" +
                                        "                                                            n.number,\r\n" +
                                        "                                                            ddt.object_id, \r\n" +
                                        "                                                            ddt.content_language, \r\n" +
                                        "                                                            ddt.definition_object_id\r\n" +
                                        "                                                        FROM Numbers n WITH (NOLOCK)\r\n" +
                                        "                                                        cross join dynamic_data_tbl_tracking ddt\r\n" +
                                        "                                                        WHERE SUBSTRING(';'+ddt.value_string, n.number, 1) = ';' AND \r\n" +
                                        "                                                            n.number <= LEN(';'+ddt.value_string) and ddt.definition_id = 2\r\n" +
                                        "                                                            and ddt.object_id IN ( SELECT con.folder_id FROM content_tracking con\r\n" +
                                        "                                                            WHERE ( " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + "))\r\n" +
                                        "                                                    )  as parsed\r\n" +
                                        "                                                )  as dynamic_data_defid2\r\n" +
                                        "                                                inner join dynamic_data_tbl_tracking dynda\r\n" +
                                        "                                                    on dynda.object_id = dynamic_data_defid2.object_id and dynda.content_language = dynamic_data_defid2.content_language\r\n" +
                                        "                                                inner join dynamic_definition_tbl_tracking dyndef\r\n" +
                                        "                                                    On dyndef.id = dynda.definition_id and dyndef.id = 1\r\n" +
                                        "                                                inner join content_folder_tbl_tracking cf\r\n" +
                                        "                                                    on cf.folder_id = dynda.object_id\r\n" +
                                        "                                                inner join content_tracking con\r\n" +
                                        "                                                    on con.folder_id = cf.folder_id \r\n" +
                                        "                                                where \r\n" +
                                        "                                                   " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + " \r\n" +
                                        "                                                and \r\n" +
                                        "                                                    dynamic_data_defid2.label in ('OptOutID', 'DefaultMessageID', 'UnsubscribeID') and \r\n" +
                                        "                                                    dynamic_data_defid2.value_string_parsed = t.emailmessages_id and dynamic_data_defid2.content_language = t.message_language\r\n" +
                                        "                                            )\r\n" +
                                        "                                        and " +
                                        TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base-table form of the content query: dynamic_data_tbl, dynamic_definition_tbl,
                // content_folder_tbl and content replace the _tracking tables, and the splitting,
                // labelling and matching stay identical. selectStatement must alias the outer
                // table as t and end where a WHERE clause can follow. This is because ' where
                // exists' is appended directly and the subquery refers to t.emailmessages_id and
                // t.message_language. The timestamp clause for t is joined with 'and' after the
                // closing parenthesis.
                return selectStatement + " where exists\r\n" +
                                        "                                            (select 'x'\r\n" +
                                        "                                                from \r\n" +
                                        "                                                (select dynamic_data_id, value_string_parsed, number, object_id, content_language, definition_object_id, \r\n" +
        		        "                                                    case\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 1 then 'BreakInheritance'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 2 then 'NotificationType'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 3 then 'SuspendNextNotification'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 4 then 'SendNextNotification'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 5 then 'Subject'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 6 then 'URL'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 7 then 'EmailFrom'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 8 then 'FileLocation'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 9 then 'WebLocation'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 10 then 'OptOutID'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 11 then 'DefaultMessageID'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 12 then 'SummaryID'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 13 then 'ContentID'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 14 then 'UseContentTitle'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 15 then 'UnsubscribeID'\r\n" +
                "                                                        when row_number() over (partition by dynamic_data_id order by number) = 16 then 'UseContentLink'\r\n" +
        		                "                                                    end as label  \r\n" +
        		                "                                                    from \r\n" +
        		                "                                                    (\r\n" +
                                        "                                                        SELECT ddt.id as dynamic_data_id, SUBSTRING(';'+ddt.value_string, n.number+1,\r\n" +
        		                "                                                            CHARINDEX(';', ddt.value_string+';', n.number)-n.number) as value_string_parsed,\r\n" +
        		                "                                                            n.number,\r\n" +
        		                "                                                            ddt.object_id, \r\n" +
        		                "                                                            ddt.content_language, \r\n" +
        		                "                                                            ddt.definition_object_id\r\n" +
        		                "                                                        FROM Numbers n WITH (NOLOCK)\r\n" +
        		                "                                                        cross join dynamic_data_tbl ddt\r\n" +
        		                "                                                        WHERE SUBSTRING(';'+ddt.value_string, n.number, 1) = ';' AND \r\n" +
        		                "                                                            n.number <= LEN(';'+ddt.value_string) and ddt.definition_id = 2\r\n" +
                                        "                                                            and ddt.object_id IN ( SELECT con.folder_id FROM content con\r\n" +
                                        "                                                            WHERE ( " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + "))\r\n" +
        		                "                                                    )  as parsed\r\n" +
                                        "                                                )  as dynamic_data_defid2\r\n" +
                                        "                                                inner join dynamic_data_tbl dynda\r\n" +
                                        "                                                    on dynda.object_id = dynamic_data_defid2.object_id and dynda.content_language = dynamic_data_defid2.content_language\r\n" +
                                        "                                                inner join dynamic_definition_tbl dyndef\r\n" +
                                        "                                                    On dyndef.id = dynda.definition_id and dyndef.id = 1\r\n" +
                                        "                                                inner join content_folder_tbl cf\r\n" +
                                        "                                                    on cf.folder_id = dynda.object_id\r\n" +
                                        "                                                inner join content con\r\n" +
                                        "                                                    on con.folder_id = cf.folder_id \r\n" +
                                        "                                                where \r\n" +
                                        "                                                   " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + " \r\n" +
                                        "                                                and \r\n" +
                                        "                                                    dynamic_data_defid2.label in ('OptOutID', 'DefaultMessageID', 'UnsubscribeID') and \r\n" +
                                        "                                                    dynamic_data_defid2.value_string_parsed = t.emailmessages_id and dynamic_data_defid2.content_language = t.message_language\r\n" +
                                        "                                            )\r\n" +
                                        "                                        and " +
                                        TimestampFilterClause.Generate("t");
            }
        }
    }
}
