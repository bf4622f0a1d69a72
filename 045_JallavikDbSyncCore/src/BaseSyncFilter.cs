/*
 * Fills the <alias_id> and <alias_lang> placeholders of a clause made by a BaseSyncFilterTemplate
 * and can swap the default column names for names the caller supplies. T is the concrete filter,
 * and GetInstance creates it.
 */
using System;

namespace Jallavik.DbSync.Core
{
    abstract class BaseSyncFilter<T> where T : class, new()
    {
        internal static T GetInstance()
        {
            return new T();
        }

        internal virtual string Generate(string column1TableAlias, string whereClause, string column1Name = null, string column2Name = null, string col2TableAlias = null)
        {
            string column1 = column1TableAlias;
            // With no language alias, both placeholders get the id alias. For example,
            // Generate("c", clause) turns both into "c".
            if (string.IsNullOrEmpty(col2TableAlias))
            {
                col2TableAlias = column1;
            }
            string filter = whereClause.Replace("<alias_id>", column1);
            filter = filter.Replace("<alias_lang>", col2TableAlias);
            // A plain substring replacement of the subclass's default column name, which runs only
            // when a name is passed.
            if (!string.IsNullOrEmpty(column1Name))
            {
                filter = filter.Replace(Column1Name, column1Name);
            }
            if (!string.IsNullOrEmpty(column2Name))
            {
                filter = filter.Replace(Column2Name, column2Name);
            }
            return filter;

        }

        protected abstract string Column1Name { get; }
        protected abstract string Column2Name { get; }
    }
}
