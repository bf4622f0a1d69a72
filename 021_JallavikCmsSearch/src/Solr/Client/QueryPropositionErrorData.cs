namespace Jallavik.Cms.Search.Solr.Client
{
    using System.Runtime.Serialization;

    /// <summary>
    /// A query proposition error from SOLR web service.
    /// </summary>
    [DataContract]
    public class QueryPropositionErrorData
    {
        #region Public Properties

        /// <summary>
        /// Gets or sets the error code.
        /// </summary>
        /// <value>The error code.</value>
        [DataMember(Name = "ErrorCode")]
        public string ErrorCode
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the exception type.
        /// </summary>
        /// <value>The exception type.</value>
        [DataMember(Name = "ExceptionType")]
        public string ExceptionType
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the exception message.
        /// </summary>
        /// <value>The exception message.</value>
        [DataMember(Name = "Message")]
        public string Message
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the stack trace.
        /// </summary>
        /// <value>The stack trace.</value>
        [DataMember(Name = "StackTrace")]
        public string StackTrace
        {
            get;
            set;
        }

        #endregion
    }
}
