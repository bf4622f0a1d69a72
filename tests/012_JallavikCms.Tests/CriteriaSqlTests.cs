/*
 * Builds SQL from Criteria objects and their subclasses and checks the WHERE text, ORDER BY text,
 * full command text, parameter values and cache keys that come out. Each test fills a criteria
 * with filters, groups, paging or taxonomy and metadata conditions. It then calls GenerateSql,
 * PopulateCommand or ToCacheKey, passing a map from property to column name. Parameters are added
 * to the given SqlCommand as @p0, @p1 and so on, and the tests read them back by name. No command
 * is ever run, so the checks cover only the generated text and parameters.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.User;
using Xunit;

namespace Jallavik.Cms.Tests
{
    public class CriteriaSqlTests
    {
        /// <summary>
        /// FolderPath is left out on purpose, so one test can check what happens with a property
        /// that has no column.
        /// </summary>
        private static readonly Dictionary<FolderProperty, string> FolderColumns = new Dictionary<FolderProperty, string>
        {
            { FolderProperty.Id, "folder_id" },
            { FolderProperty.FolderName, "folder_name" },
            { FolderProperty.ParentId, "parent_id" },
            { FolderProperty.FolderType, "folder_type" },
        };

        private static object Param(SqlCommand command, string name)
        {
            // Throws if the name was never added, so a wrong parameter name fails the test.
            return command.Parameters[name].Value;
        }

        [Fact]
        public void FiltersAreJoinedByConditionWithEveryValueAsParameter()
        {
            // This constructor sets the sort property and direction, and the direction shows up as
            // "DESC".
            var criteria = new Criteria<FolderProperty>(FolderProperty.FolderName, EkEnumeration.OrderByDirection.Descending);
            criteria.AddFilter(FolderProperty.ParentId, CriteriaFilterOperator.GreaterThan, 5L);
            // A value holding a quote and a comment marker, to show that values reach the SQL only
            // as parameters.
            criteria.AddFilter(FolderProperty.FolderName, CriteriaFilterOperator.NotEqualTo, "x' OR 1=1 --");
            var command = new SqlCommand();

            string where, orderBy;
            criteria.GenerateSql(command, FolderColumns, out where, out orderBy);

            // With the default condition the filters are joined by AND. Each is wrapped in its own
            // parentheses, and the parameters are numbered in the order the filters were added.
            Assert.Equal("((parent_id > @p0) AND (folder_name <> @p1))", where);
            Assert.Equal("folder_name DESC", orderBy);
            Assert.Equal(5L, Param(command, "@p0"));
            // The value is stored unchanged, and the SQL text holds only @p1.
            Assert.Equal("x' OR 1=1 --", Param(command, "@p1"));
        }

        [Fact]
        public void ListLikeNullAndSubSelectOperatorsWriteTheirOwnTests()
        {
            var criteria = new Criteria<FolderProperty>();
            criteria.AddFilter(FolderProperty.FolderType, CriteriaFilterOperator.In, new[] { 0, 1 });
            // An empty In list cannot match anything, so it becomes "1 = 0" and uses no parameter.
            criteria.AddFilter(FolderProperty.Id, CriteriaFilterOperator.In, new long[0]);
            // For Contains, % and _ in the value are escaped with a backslash and the whole value
            // is wrapped in %. "50%_off" becomes "%50\%\_off%" under ESCAPE '\'.
            criteria.AddFilter(FolderProperty.FolderName, CriteriaFilterOperator.Contains, "50%_off");
            // EqualTo with null gives IS NULL. IsNull with false gives IS NOT NULL. Neither uses a
            // parameter.
            criteria.AddFilter(FolderProperty.ParentId, CriteriaFilterOperator.EqualTo, null);
            criteria.AddFilter(FolderProperty.Id, CriteriaFilterOperator.IsNull, false);
            // The StoredProcedure operator puts its text into IN (...) as raw SQL, not as a
            // parameter.
            criteria.AddFilter(FolderProperty.Id, CriteriaFilterOperator.StoredProcedure, "select folder_id from content_folder_tbl where private_content = 0");
            // Like passes its pattern through unescaped and without an ESCAPE clause, unlike
            // Contains.
            criteria.AddFilter(FolderProperty.FolderName, CriteriaFilterOperator.Like, "a_b%");
            var command = new SqlCommand();

            string where, orderBy;
            criteria.GenerateSql(command, FolderColumns, out where, out orderBy);

            Assert.Equal("((folder_type IN (@p0, @p1)) AND (1 = 0) AND (folder_name LIKE @p2 ESCAPE '\\') AND (parent_id IS NULL) AND (folder_id IS NOT NULL)"
                + " AND (folder_id IN (select folder_id from content_folder_tbl where private_content = 0)) AND (folder_name LIKE @p3))", where);
            // Four parameters: two for the In list and one each for Contains and Like.
            Assert.Equal(4, command.Parameters.Count);
            Assert.Equal("%50\\%\\_off%", Param(command, "@p2"));
            Assert.Equal("a_b%", Param(command, "@p3"));
            // With no sort given, the order defaults to Id ascending.
            Assert.Equal("folder_id ASC", orderBy);
        }

        [Fact]
        public void GroupsUseTheirOwnConditionAndRequiredPartsAlwaysApply()
        {
            var criteria = new Criteria<FolderProperty>();
            // The criteria's Or joins its own filters and its groups. The group below joins its
            // two filters with its own Or.
            criteria.Condition = LogicalOperation.Or;
            criteria.AddFilter(FolderProperty.FolderType, CriteriaFilterOperator.EqualTo, EkEnumeration.FolderType.Calendar);
            var group = new CriteriaFilterGroup<FolderProperty> { Condition = LogicalOperation.Or };
            group.AddFilter(FolderProperty.FolderName, CriteriaFilterOperator.StartsWith, "a");
            group.AddFilter(FolderProperty.FolderName, CriteriaFilterOperator.EndsWith, "z");
            criteria.FilterGroups.Add(group);
            criteria.RequiredFilterGroup = new CriteriaFilterGroup<FolderProperty>();
            criteria.RequiredFilterGroup.AddFilter(FolderProperty.ParentId, CriteriaFilterOperator.EqualTo, 0);
            criteria.RequiredFilterSql = "private = 0";
            var command = new SqlCommand();

            string where, orderBy;
            criteria.GenerateSql(command, FolderColumns, out where, out orderBy);

            // RequiredFilterSql comes first, then the required group, and both are ANDed onto the
            // rest, so Or cannot weaken them. The required group's value is numbered last, @p3,
            // even though its text comes first.
            Assert.Equal("(private = 0) AND ((parent_id = @p3)) AND ((folder_type = @p0) OR ((folder_name LIKE @p1 ESCAPE '\\') OR (folder_name LIKE @p2 ESCAPE '\\')))", where);
            // The enum filter value is stored as its int value.
            Assert.Equal((int)EkEnumeration.FolderType.Calendar, Param(command, "@p0"));
            Assert.Equal("a%", Param(command, "@p1"));
            Assert.Equal("%z", Param(command, "@p2"));
            Assert.Equal(0, Param(command, "@p3"));
        }

        [Fact]
        public void AFieldWithoutAColumnCannotBeFilteredAndGivesNoOrder()
        {
            var filtered = new Criteria<FolderProperty>();
            filtered.AddFilter(FolderProperty.FolderPath, CriteriaFilterOperator.EqualTo, "/");
            var sorted = new Criteria<FolderProperty>(FolderProperty.FolderPath);
            sorted.PagingInfo = new PagingInfo(10, 1);
            var command = new SqlCommand();
            string where, orderBy;

            // Filtering on a property with no column throws ArgumentException.
            Assert.Throws<ArgumentException>(() => filtered.GenerateSql(new SqlCommand(), FolderColumns, out where, out orderBy));
            sorted.PopulateCommand(command, FolderColumns, "content_folder_tbl");
            // Sorting on a property with no column gives no order: ROW_NUMBER falls back to ORDER
            // BY (SELECT NULL).
            Assert.StartsWith("SELECT * FROM (SELECT *, ROW_NUMBER() OVER (ORDER BY (SELECT NULL)) AS RowNumber FROM content_folder_tbl) AS PagedResults", command.CommandText);
        }

        [Fact]
        public void PopulateCommandReadsTheRequestedPageThenTheTotal()
        {
            var criteria = new Criteria<FolderProperty>(FolderProperty.Id, EkEnumeration.OrderByDirection.Ascending);
            criteria.AddFilter(FolderProperty.ParentId, CriteriaFilterOperator.EqualTo, 7L);
            // PagingInfo(10, 3) means 10 rows per page and page 3, as the row bounds below show.
            criteria.PagingInfo = new PagingInfo(10, 3);
            var command = new SqlCommand();

            criteria.PopulateCommand(command, FolderColumns, "content_folder_tbl");

            // Two statements share the same WHERE and parameters: the page through ROW_NUMBER,
            // then the total COUNT(*).
            Assert.Equal(
                "SELECT * FROM (SELECT *, ROW_NUMBER() OVER (ORDER BY folder_id ASC) AS RowNumber FROM content_folder_tbl WHERE ((parent_id = @p0))) AS PagedResults WHERE RowNumber BETWEEN @StartRow AND @EndRow ORDER BY RowNumber;"
                + Environment.NewLine + "SELECT COUNT(*) FROM content_folder_tbl WHERE ((parent_id = @p0));",
                command.CommandText);
            // StartRow is (3 - 1) * 10 + 1 = 21 and EndRow is 3 * 10 = 30. BETWEEN includes both
            // ends.
            Assert.Equal(21, Param(command, "@StartRow"));
            Assert.Equal(30, Param(command, "@EndRow"));

            // A page size of 0 turns paging off: a plain SELECT with ORDER BY, and no row
            // parameters.
            criteria.PagingInfo = new PagingInfo(0);
            var unpaged = new SqlCommand();
            criteria.PopulateCommand(unpaged, FolderColumns, "content_folder_tbl");
            Assert.StartsWith("SELECT * FROM content_folder_tbl WHERE ((parent_id = @p0)) ORDER BY folder_id ASC;", unpaged.CommandText);
            Assert.False(unpaged.Parameters.Contains("@StartRow"));
        }

        [Fact]
        public void DerivedTaxonomyCriteriaAppendsSubqueriesWithoutDoublingParameters()
        {
            var criteria = new UserTaxonomyCriteria(UserProperty.Id, EkEnumeration.OrderByDirection.Ascending);
            criteria.AddFilter(UserProperty.UserName, CriteriaFilterOperator.EqualTo, "ann");
            // Adds a taxonomy id of 12. The true argument is the recursion flag, the value the
            // cache-key test varies.
            criteria.AddFilter(12L, true);
            var columns = new Dictionary<UserProperty, string> { { UserProperty.Id, "user_id" }, { UserProperty.UserName, "user_name" } };
            var command = new SqlCommand();

            string where, orderBy;
            criteria.GenerateSql(command, columns, out where, out orderBy);

            // The taxonomy subquery is ANDed after the normal filters and compares
            // parent_taxonomy_id with a parameter. The text embeds a \r\n and ends with
            // Environment.NewLine.
            Assert.Equal("((user_name = @p0)) AND ((user_id IN (select taxonomy_item_id from cms_taxonomyitemrecursivelistview where \r\nparent_taxonomy_id = @p1)))" + Environment.NewLine, where);
            // Only two parameters exist, so the taxonomy id is added once even though the subquery
            // part is built separately from the filters.
            Assert.Equal(2, command.Parameters.Count);
            Assert.Equal(12L, Param(command, "@p1"));
        }

        [Fact]
        public void ContentMetadataCriteriaMatchesTypeAndValueInOneMetadataRow()
        {
            var criteria = new ContentMetadataCriteria();
            // The first argument is a metadata name, not a property, and it becomes a parameter
            // compared with meta_name.
            criteria.AddFilter("Keywords", CriteriaFilterOperator.Contains, "cms");
            var command = new SqlCommand();

            string where, orderBy;
            criteria.GenerateSql(command, new Dictionary<ContentProperty, string> { { ContentProperty.Id, "content_id" } }, out where, out orderBy);

            // Name and value are tested inside one subquery, so both must match in the same
            // metadata row. The value uses the escaped LIKE form of Contains.
            Assert.Equal("content_id IN (select content_id from cms_contentmetadatalistview where (meta_name = @p0) AND (meta_value LIKE @p1 ESCAPE '\\'))", where);
            Assert.Equal("Keywords", Param(command, "@p0"));
        }

        [Fact]
        public void CriteriaSentThroughADataContractSerializerGivesTheSameSql()
        {
            var criteria = new Criteria<FolderProperty>(FolderProperty.FolderName, EkEnumeration.OrderByDirection.Descending);
            criteria.AddFilter(FolderProperty.ParentId, CriteriaFilterOperator.In, new List<long> { 3, 4 });
            criteria.PagingInfo = new PagingInfo(20, 2);
            // List<long> is passed as a known type because the In filter value is held as an
            // object. Without it the serializer cannot write that value.
            var serializer = new System.Runtime.Serialization.DataContractSerializer(typeof(Criteria<FolderProperty>), new[] { typeof(List<long>) });
            var stream = new System.IO.MemoryStream();
            serializer.WriteObject(stream, criteria);
            stream.Position = 0;
            var copy = (Criteria<FolderProperty>)serializer.ReadObject(stream);

            var original = new SqlCommand();
            var received = new SqlCommand();
            criteria.PopulateCommand(original, FolderColumns, "content_folder_tbl");
            copy.PopulateCommand(received, FolderColumns, "content_folder_tbl");

            Assert.Equal(original.CommandText, received.CommandText);
            // The copy keeps the paging: page 2 of 20 gives StartRow 21.
            Assert.Equal(21, Param(received, "@StartRow"));
            // The list's elements become @p0 = 3 and @p1 = 4, with the long type kept through the
            // round trip.
            Assert.Equal(4L, Param(received, "@p1"));
        }

        [Fact]
        public void CollectionOrTaxonomyGroupsThatGiveNoSqlLeaveNoDanglingJoiner()
        {
            string where, orderBy;
            var collection = new ContentCollectionCriteria();
            collection.AddFilter(ContentProperty.Id, CriteriaFilterOperator.EqualTo, 5L);
            collection.GenerateSql(new SqlCommand(), new Dictionary<ContentProperty, string> { { ContentProperty.Id, "content_id" } }, out where, out orderBy);
            // A collection criteria with no collection filter adds nothing and leaves no trailing
            // AND.
            Assert.Equal("((content_id = @p0))", where);

            var users = new UserTaxonomyCriteria();
            users.AddFilter(UserProperty.UserName, CriteriaFilterOperator.EqualTo, "ann");
            // An empty taxonomy group gives no SQL and likewise adds no joiner.
            users.TaxonomyGroupFilters.Add(new UserTaxonomyFilterGroup());
            users.GenerateSql(new SqlCommand(), new Dictionary<UserProperty, string> { { UserProperty.UserName, "user_name" } }, out where, out orderBy);
            Assert.Equal("((user_name = @p0))", where);
        }

        [Fact]
        public void CacheKeysDifferWhenOnlyRecursionDiffers()
        {
            // Only the recursion flag differs between each pair, so each key must include it.
            Func<bool, string> content = recursive => new ContentCriteria { FolderRecursive = recursive }.ToCacheKey();
            Func<bool, string> events = recursive => { var c = new EventTaxonomyCriteria(); c.AddFilter(12L, recursive); return c.ToCacheKey(); };
            Func<bool, string> users = recursive => { var c = new UserTaxonomyCriteria(); c.AddFilter(12L, recursive); return c.ToCacheKey(); };
            Func<bool, string> contents = recursive => { var c = new ContentTaxonomyCriteria(); c.AddFilter(12L, recursive); return c.ToCacheKey(); };

            Assert.NotEqual(content(false), content(true));
            Assert.NotEqual(events(false), events(true));
            Assert.NotEqual(users(false), users(true));
            Assert.NotEqual(contents(false), contents(true));
        }

        [Fact]
        public void CacheKeysDifferWhenSelectionOrPageDiffers()
        {
            Func<string, int, string> key = (name, page) =>
            {
                var criteria = new Criteria<FolderProperty>();
                criteria.AddFilter(FolderProperty.FolderName, CriteriaFilterOperator.EqualTo, name);
                // PagingInfo already exists on a new criteria, so the page can be set directly.
                criteria.PagingInfo.CurrentPage = page;
                return criteria.ToCacheKey();
            };

            // The same selection and page give the same key, which is what lets cached results be
            // reused.
            Assert.Equal(key("a", 1), key("a", 1));
            Assert.NotEqual(key("a", 1), key("b", 1));
            Assert.NotEqual(key("a", 1), key("a", 2));
        }
    }
}
