/*
 * Assembles a select clause from column names, a table name and an alias, all inserted verbatim
 * without quoting. Example: columns content_id and content_language, table content and alias c
 * give " select content_id,content_language from content c ". The trailing space keeps any text
 * appended directly separate.
 */
using System.Collections.Generic;
using System.Text;

namespace Jallavik.DbSync.Core
{
    public static class SelectStatement
    {
        public static string Generate(string columnName, string tableName, string tableAlias)
        {
            return Generate(new List<string>() { columnName }, tableName, tableAlias);
        }

        public static string Generate(List<string> columnNames, string tableName, string tableAlias)
        {
            StringBuilder selectStatement = new StringBuilder();
            selectStatement.Append(" select ");
            for (int i = 0; i < columnNames.Count; i++)
            {
                // Only the first column goes in without a leading comma. An empty list gives "
                // select  from " followed by the table and alias.
                if (i == 0)
                {
                    selectStatement.Append(columnNames[i]);
                }
                else
                {
                    selectStatement.Append("," + columnNames[i]);
                }
            }

            selectStatement.Append(" from ");
            selectStatement.Append(tableName + " ");
            selectStatement.Append(tableAlias + " ");
            return selectStatement.ToString();
        }
    }
}
