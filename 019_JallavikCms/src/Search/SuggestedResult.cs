using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents a suggested search result.
    /// </summary>
    [Serializable]
    public class SuggestedResult
    {
		/// <summary>
		/// A ContentId of -1 marks a result built without a content item behind it.
		/// </summary>
		public SuggestedResult()
		{
			this.ContentId = -1;
		}
        /// <summary>
        /// Identifier of the suggested result.
        /// </summary>
        public Guid Id
        {
            get;
            set;
        }

        /// <summary>
        /// Title of result
        /// </summary>
        public String Title
        {
        	get; 
        	set; 
        }

        /// <summary>
        /// The url of the suggested result
        /// </summary>
        public String Url
        {
            get;
            set;
        }

        /// <summary>
        /// Description of result
        /// </summary>
        public String Description
        {
        	get; 
        	set; 
        }

        /// <summary>
        /// ContentId of result
        /// </summary>
        public Int64 ContentId
        {
            get;
            set;
        }

        public override Boolean Equals(Object obj)
        {
            Boolean returnValue = false;
            SuggestedResult other = obj as SuggestedResult;

            if (other != null)
            {
                // Identity rests only on Id; two results with the same Id but different Title or
                // Url are equal.
                returnValue = (this.Id.Equals(other.Id));
            }

            return returnValue;
        }

        /// <summary>
        /// The hash comes from Id alone so that it stays consistent with Equals and sets or
        /// dictionaries keyed on results behave.
        /// </summary>
        public override Int32 GetHashCode()
        {
            return this.Id.GetHashCode();
        }

        public override String ToString()
        {
            return String.Format("{0} | {1}", this.Title, this.Url);
        }
    }
}
