namespace Jallavik.Cms.Extensibility
{
	using System;
	using System.Data.Common;

	using Jallavik.Cms.Common;

	/// <summary>
	/// CmsEventArgs contains the arguments passed to the strategy methods.
	/// </summary>
	public class CmsEventArgs : EventArgs
	{
		/// <summary>
		/// Defaults to -1 when the parameterless constructor is used, which tells a caller-supplied
		/// ID apart from an unset one.
		/// </summary>
		private long _objectId;
		private EkRequestInformation _requestInformation;
		/// <summary>
		/// May be null. A handler that does database work should enlist in this transaction when it
		/// is present, so its changes commit or roll back with the operation.
		/// </summary>
		private DbTransaction _transaction;

        /// <summary>
        /// Chains to the full constructor with ID -1, no request information and no transaction.
        /// </summary>
        public CmsEventArgs() : this(-1) 
        {
        }

		/// <summary>
		/// CmsEventArgs contains the arguments passed to the strategy methods.
		/// </summary>
		/// <param name="objectId">For Before methods that could include the existing ID and after methods include the new ID</param>
        public CmsEventArgs(long objectId) : this(objectId, null, null) 
        {
        }

		/// <summary>
		/// CmsEventArgs contains the arguments passed to the strategy methods.
		/// </summary>
		/// <param name="objectId">For Before methods that could include the existing ID and after methods include the new ID</param>
        /// <param name="requestInformation">Jallavik.Cms.Common.EkRequestInformation object representing the cookie</param>
        public CmsEventArgs(long objectId, EkRequestInformation requestInformation) : this(objectId, requestInformation, null) 
        {
        }

		/// <summary>
		/// CmsEventArgs contains the arguments passed to the strategy methods.
		/// </summary>
		/// <param name="objectId">For Before methods that could include the existing ID and after methods include the new ID</param>
		/// <param name="requestInformation">EkRequestInformation object representing the cookie</param>
		/// <param name="transaction">A DbTransaction under whose influence the operation should be performed</param>
        public CmsEventArgs(long objectId, EkRequestInformation requestInformation, DbTransaction transaction)
		{
			// All overloads end here, so any new field initialization belongs in this constructor.
			_objectId = objectId;
			_requestInformation = requestInformation;
			_transaction = transaction;
		}

        /// <summary>
        /// Starts false. Only a handler setting it to true asks the caller to cancel, and the
        /// message below is optional.
        /// </summary>
        private bool _isCancelled = false;
		private string _message;

		/// <summary>
		/// ObjectId is the ID for the primary object being passed into the Strategy method.
		/// </summary>
        public long ObjectId
		{
			get
			{
				return _objectId;
			}
			set
			{
				_objectId = value;
			}
		}

		/// <summary>
		/// RequestInformation contains information pertaining to the site.
		/// </summary>
        public EkRequestInformation RequestInformation
		{
			get
			{
				return _requestInformation;
			}
			set
			{
				_requestInformation = value;
			}
		}

		/// <summary>
		/// A DbTransaction under whose influence the operation should be performed
		/// </summary>
		public DbTransaction Transaction
		{
			get
			{
				return _transaction;
			}
			set
			{
				_transaction = value;
			}
		}

		/// <summary>
		/// Get or set a value indicating whether the event associated with the Cms event
		/// notification should be cancelled.
		/// </summary>
		public bool IsCancelled
		{
			get
			{
				return _isCancelled;
			}
			set
			{
				_isCancelled = value;
			}
		}

		/// <summary>
		/// Optionally place a message when cancelling an event
		/// that can appear in a log or exception.
		/// </summary>
		public string CancellationMessage
		{
			get
			{
				return _message;
			}
			set
			{
				_message = value;
			}
		}
	}
}
