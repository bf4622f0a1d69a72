/*
 * Turns two parallel lists of numeric ids and language ids into SQL IN filters whose table aliases
 * stay as <alias_id> and <alias_lang> placeholders, which BaseSyncFilter.Generate fills later.
 * Subclasses supply the two column names. Create must run before either getter. If the input fails
 * validation, Create returns without building anything, and both getters then throw
 * SyncFilterTemplateNotCreatedException.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace Jallavik.DbSync.Core
{
    public abstract class BaseSyncFilterTemplate
    {
        /// <summary>
        /// Set only when Create succeeds, and it gates both getters.
        /// </summary>
        private bool _created;
        private List<string> _column1Values;
        private List<string> _column2Values;
        private StringBuilder _column1And2ClauseBuilder = new StringBuilder();
        private StringBuilder _column1ClauseBuilder = new StringBuilder();
        protected BaseSyncFilterTemplate(List<string> column1Values, List<string> column2Values)
        {
            _column1Values = column1Values;
            _column2Values = column2Values;
        }

        /// <summary>
        /// Requires both lists to be non-null, non-empty and of equal length, and to hold only
        /// integers that fit in a long. Index i of one list pairs with index i of the other.
        /// </summary>
        private bool HaveConsistentBaseData()
        {
            return _column1Values != null && _column2Values != null
                                          && _column1Values.Count > 0 && _column2Values.Count > 0
                                          && _column1Values.Count == _column2Values.Count
                                          && AreIntegers(_column1Values) && AreIntegers(_column2Values);
        }

        /// <summary>
        /// Parses with the invariant culture and NumberStyles.Integer, so surrounding whitespace
        /// and a leading sign pass, but "1,000" or "1.5" fail.
        /// </summary>
        private static bool AreIntegers(List<string> values)
        {
            long number;
            foreach (string value in values)
            {
                if (!long.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, out number))
                {
                    return false;
                }
            }
            return true;
        }

        public string GetIdAndLangClause()
        {
            if (!_created)
            {
                throw new SyncFilterTemplateNotCreatedException();
            }
            return _column1And2ClauseBuilder.ToString();
        }

        public string GetIdClause()
        {
            if (!_created)
            {
                throw new SyncFilterTemplateNotCreatedException();
            }
            return _column1ClauseBuilder.ToString();
        }

        public void Create()
        {
            if (!HaveConsistentBaseData())
            {
                return;
            }
            StringBuilder id1Builder = new StringBuilder();
            StringBuilder col2Builder = new StringBuilder();
            for (int i = 0; i < _column1Values.Count; i++)
            {
                // Parsing again writes the numbers in normal form, so " +007" becomes 7.
                id1Builder.AppendFormat(CultureInfo.InvariantCulture, "{0}, ", long.Parse(_column1Values[i], NumberStyles.Integer, CultureInfo.InvariantCulture));
                col2Builder.AppendFormat(CultureInfo.InvariantCulture, "{0}, ", long.Parse(_column2Values[i], NumberStyles.Integer, CultureInfo.InvariantCulture));
            }

            // Cuts the final ", ". Validation guarantees at least one value, so the builder holds
            // at least three characters, such as "5, ".
            id1Builder.Remove(id1Builder.Length - 2, 2);
            col2Builder.Remove(col2Builder.Length - 2, 2);

            // The id-only clause uses just the first list, such as " (<alias_id>.content_id IN (5,
            // 7) ) ".
            _column1ClauseBuilder.AppendFormat(" (<alias_id>.{0} IN ({1}) ) ", Column1Name, id1Builder.ToString());
            // For ids 5 and 7 and languages 1033 and 1036 on the content subclass, this gives "
            // (<alias_id>.content_id IN (5, 7) and <alias_lang>.content_language IN (1033, 1036) )
            // ".
            _column1And2ClauseBuilder.AppendFormat(" (<alias_id>.{0} IN ({1}) and <alias_lang>.{2} IN ({3}) ) ", Column1Name, id1Builder.ToString(), Column2Name, col2Builder.ToString());
            _created = true;
        }

        protected abstract string Column1Name { get; }
        protected abstract string Column2Name { get; }
    }
}
