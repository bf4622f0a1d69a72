/*
 * Defines a synonym record, a reduced synonym type that holds only an id and a name, and a
 * comparer that orders the reduced type by name. SynonymData links a synonym to a term through
 * TermID and TermName and adds a keyword string, a language id and a modification date. The
 * comparer can be passed to List<T>.Sort or any other call that takes an
 * IComparer<SynonymsNotUsed>.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable()]
    public class SynonymData
    {
#region private members
        /// <summary>
        /// constructor
        /// </summary>
        public SynonymData() { }
        /// <summary>
        /// None of these fields has an initializer: strings start null, LanguageID at 0 and
        /// DateModified at DateTime.MinValue.
        /// </summary>
        private Guid m_ID;
        private string m_Name;
        private string m_TermName;
        private Guid m_TermID;
        /// <summary>
        /// Held as one string; nothing here splits it into separate keywords.
        /// </summary>
        private string m_TermsKeywords;
        private DateTime m_DateModified;
        private int m_LanguageID;
#endregion
        /// <summary>
        /// Synonym ID
        /// </summary>
        public Guid ID
        {
            get
            {
                return this.m_ID;
            }
            set
            {
                this.m_ID = value;
            }
        }

        /// <summary>
        /// name of the synonum
        /// </summary>
        public string Name
        {
            get
            {
                return this.m_Name;
            }
            set
            {
                this.m_Name = value;
            }
        }

        /// <summary>
        /// Tax name
        /// </summary>
        public string TermName
        {
            get
            {
                return this.m_TermName;
            }
            set
            {
                this.m_TermName = value;
            }
        }

        /// <summary>
        /// Tax ID
        /// </summary>
        public Guid TermID
        {
            get
            {
                return this.m_TermID;
            }
            set
            {
                this.m_TermID = value;
            }
        }

        /// <summary>
        /// Date last modified
        /// </summary>
        public DateTime DateModified
        {
            get
            {
                return this.m_DateModified;
            }
            set
            {
                this.m_DateModified = value;
            }
        }

        /// <summary>
        /// keywords
        /// </summary>

        public string TermsKeywords
        {
            get
            {
                return this.m_TermsKeywords;
            }
            set
            {
                this.m_TermsKeywords = value;
            }
        }

        /// <summary>
        /// LanguageID
        /// </summary>
        public int LanguageID
        {
            get
            {
                return this.m_LanguageID;
            }
            set
            {
                this.m_LanguageID = value;
            }
        }
    }

    [Serializable()]
    public class SynonymsNotUsed
    {

#region private members
        /// <summary>
        /// constructor
        /// </summary>
        public SynonymsNotUsed() { }
        /// <summary>
        /// Only the id and name are kept, and nothing in this type refers back to SynonymData.
        /// </summary>
        private Guid m_ID;
        private string m_Name;
#endregion



        
        
        /// <summary>
        /// Synonym ID
        /// </summary>
        public Guid ID
        {
            get
            {
                return this.m_ID;
            }
            set
            {
                this.m_ID = value;
            }
        }

        /// <summary>
        /// name of the synonum
        /// </summary>
        public string Name
        {
            get
            {
                return this.m_Name;
            }
            set
            {
                this.m_Name = value;
            }
        }

        
    }

    public class SynonymsNotUsedComparer : System.Collections.Generic.IComparer<SynonymsNotUsed>
    {
        #region IComparer<SynonymsNotUsed> Members

        /// <summary>
        /// Returns a negative, zero or positive value as Sort expects; the null checks run first so
        /// that Name is read only from non-null instances.
        /// </summary>
        public int Compare(SynonymsNotUsed x, SynonymsNotUsed y)
        {
            if (x == null)
            {
                // Two null entries compare as equal.
                if (y == null)
                {
                    return 0;
                }

                // If x is null and y is not null, y is greater.
                return -1;
            }

            // If x is not null and y is null, x is greater.
            if (y == null)
            {
                return 1;
            }
            // String.CompareTo uses the current culture, so "apple" against "Banana" gives a
            // negative result; a null x.Name throws NullReferenceException, while a null y.Name
            // with a non-null x.Name gives a positive value.
            return x.Name.CompareTo(y.Name);
        }

        #endregion
    }
}
