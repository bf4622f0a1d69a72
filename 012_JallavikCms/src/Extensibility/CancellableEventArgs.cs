/*
 * Carries an object id, request information and a transaction through the base class, and adds a
 * cancellation flag and message that any event handler can set.
 */
using Jallavik.Cms.Common;
using System.Data.Common;

namespace Jallavik.Cms.Extensibility
{
    public class CancellableEventArgs : CmsEventArgs
    {
        private bool _isCancelled;
        private string _message;

        /// <summary>
        /// With no arguments, the object id is -1, and the request information and transaction are
        /// null, through the chained constructors.
        /// </summary>
        public CancellableEventArgs()
            : this(-1)
        {
        }

        public CancellableEventArgs(long objectId)
            : this(objectId, null, null)
        {
        }

        public CancellableEventArgs
            (long objectId, EkRequestInformation requestInformation)
            : this(objectId, requestInformation, null)
        {
        }

        public CancellableEventArgs
            (long objectId, EkRequestInformation requestInformation, DbTransaction transaction)
            : base(objectId, requestInformation, transaction)
        {
        }

        public bool IsCancelled
        {
            get { return _isCancelled; }
            set { _isCancelled = value; }
        }

        /// <summary>
        /// Stays null unless a handler assigns it.
        /// </summary>
        public string CancellationMessage
        {
            get { return _message; }
            set { _message = value; }
        }
    }
}
