using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// SynonymSet object model class, that represents the synonymset table
    /// because a synonymset can contain many terms
    /// 
    /// This should be complex to represent multiple terms in a single synset
    /// </summary>
    [Serializable]
    public class SynonymSet
    {
        /// <summary>
        /// Terms always starts as an empty list, so Contains only needs its null guard when a
        /// caller or deserializer assigns null.
        /// </summary>
        public SynonymSet()
        {
            Terms = new List<SynonymSetTerm>();
        }

        /// <summary>
        /// Identifier of the synonym set.
        /// </summary>
        public Guid Id
        {
            get; set;
        }

        /// <summary>
        /// Language Id of Synonym Set
        /// </summary>
        public Int32 LanguageId
        {
            get; set;
        }

        /// <summary>
        /// List of n SynonymSetTerm which represent the terms represented 
        /// in this synonymset.
        /// </summary>
        public List<SynonymSetTerm> Terms
        {
            get; set;
        }

        ///<summary>
        /// Determines if the SynonymSet contains the specified term.
        ///</summary>
        public Boolean Contains(String term)
        {
            // A null term is rejected up front because the lambda below calls Trim on it for every
            // entry.
            if(term == null)
            {
                throw new ArgumentNullException("term");
            }

            // The match ignores surrounding spaces and case, so " Car " matches "car", but it uses
            // the current culture's ToLower while Equals below uses ToLowerInvariant. A stored
            // term that is null makes Exists throw NullReferenceException.
            return (this.Terms != null) 
                && (this.Terms.Exists(t => (t.Term.Trim().ToLower()) == term.Trim().ToLower()));
        }
    }

    /// <summary>
    /// Searchterms object model class, that represents the searchterms table
    /// </summary>
    [Serializable]
    public class SynonymSetTerm
    {
        /// <summary>
        /// Identifier of the term.
        /// </summary>
        public Guid Id 
        { 
            get; 
            set; 
        }

        /// <summary>
        /// The string value of the term
        /// </summary>
        public String Term 
        { 
            get; 
            set; 
        }

        /// <summary>
        /// Checks for equality checked on Term and also for SynonymSetTerm (as opposed to an arbitrary [phrase]).
        /// </summary>
        /// <param name="obj">Must be a SynonymSetTerm, else false is returned. Equality is checked on the Term property (case insensitive).</param>
        public override Boolean Equals(Object obj)
        {
            Boolean returnValue = false;
            // Only another SynonymSetTerm can be equal; Id plays no part, so two terms with
            // different Ids but the same trimmed, lower-cased text compare equal.
            SynonymSetTerm other = obj as SynonymSetTerm;

            if (other != null)
            {
                // If either Term is null the result is false, so two terms that both have a null
                // Term are not equal to each other.
                returnValue = (null != other.Term)
                    && (null != this.Term)
                    && this.Term.Trim().ToLowerInvariant() == other.Term.Trim().ToLowerInvariant();
            }

            return returnValue;
        }

        /// <summary>
        /// Hash code consistent with Equals: based on the trimmed, lower-cased Term.
        /// </summary>
        public override Int32 GetHashCode()
        {
            return (null == this.Term) ? 0 : this.Term.Trim().ToLowerInvariant().GetHashCode();
        }
    }
}
