namespace Jallavik.FileSync.Common
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    /// <summary>
    /// An action result that contains the result and success metrics.
    /// </summary>
    /// <typeparam name="T">Result type.</typeparam>
    [Serializable]
    [DataContract]
    public class ActionResult<T>
    {
        /// <summary>The status codes of a file hash request (as the file sync provider reads them).</summary>
        public enum ReturnStatus : uint
        {
            OK = 0,
            INVALID_ARG = 0x80070057
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ActionResult{T}" /> class.
        /// </summary>
        public ActionResult()
        {
            // Results starts as an empty list, so ResultsSafe is false until at least one item is
            // added, even when Success is true.
            this.Results = new List<T>();
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="ActionResult{T}" /> is success.
        /// </summary>
        /// <value>
        /// <c>true</c> if success; otherwise, <c>false</c>.
        /// </value>
        [DataMember]
        public bool? Success { get; set; }

        /// <summary>
        /// Gets or sets the result.
        /// </summary>
        /// <value>
        /// The result.
        /// </value>
        [DataMember]
        public T Result { get; set; }

        /// <summary>
        /// Gets or sets the list of results.
        /// </summary>
        /// <value>
        /// The results.
        /// </value>
        [DataMember]
        public List<T> Results { get; set; }

        /// <summary>
        /// Determines whether [is result valid].
        /// </summary>
        /// <returns>
        ///   <c>true</c> if the result value is different from default value and the success of the method call is true; otherwise, <c>false</c>.
        /// </returns>
        public bool ResultSafe()
        {
            // A null Success counts as failure, the same as false.
            if (this.Success.HasValue && this.Success.Value)
            {
                // For a value type T the null check is always true, so for value types this
                // reduces to a check on Success alone.
                return this.Result != null;
            }

            return false;
        }

        /// <summary>
        /// Determines whether [is results valid].
        /// </summary>
        /// <returns>
        ///   <c>true</c> if the query to produce list of results produced one or more results and the success of the method is true; otherwise, <c>false</c>.
        /// </returns>
        public bool ResultsSafe()
        {
            // A null Results list counts as failure, since the property has a public setter and
            // can be cleared.
            if (this.Success.HasValue && this.Success.Value && this.Results != null)
            {
                return this.Results.Count > 0;
            }

            return false;
        }
    }
}
