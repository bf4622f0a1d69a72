/*
 * Tracks one asynchronous operation for the IIS pipeline: the caller's callback and state,
 * completion flags, result, error and a RequestNotificationStatus. The five-argument constructor
 * may create it already completed and then fires the callback at once. Complete records the
 * outcome and fires the callback. End then returns the result or rethrows a stored error. No wait
 * handle is offered, so callers rely on the callback or IsCompleted.
 */
using System;
using System.Web;

namespace Jallavik.IISPipeline.Handlers
{ 
    class HttpAsyncResult: IAsyncResult
    {
        private object _asyncState; 
        private AsyncCallback _callback;
        private bool _completed; 
        private bool _completedSynchronously; 
        private Exception _error;
        private object _result;
        private RequestNotificationStatus _status; 

        internal HttpAsyncResult(AsyncCallback cb, object state)
        { 
            _callback = cb;
            _asyncState = state;
            _status = RequestNotificationStatus.Continue; 
        }

        internal HttpAsyncResult(AsyncCallback cb, object state, bool completed, object result, Exception error) 
        {
            _callback = cb; 
            _asyncState = state; 
            _completed = completed;
            // An operation created already complete counts as having completed synchronously.
            _completedSynchronously = completed; 
            _result = result;
            _error = error;
            _status = RequestNotificationStatus.Continue;
            // The callback runs inside the constructor, before the caller receives the object.
            if (_completed && _callback != null) 
            {
                _callback(this); 
            } 
        }

        internal void Complete(bool synchronous, object result, Exception error)
        {
            // Status defaults to Continue when the caller supplies none.
            Complete(synchronous, result, error, RequestNotificationStatus.Continue); 
        }

        internal void Complete(bool synchronous, object result, Exception error, RequestNotificationStatus status) 
        { 
            _completed = true;
            _completedSynchronously = synchronous; 
            _result = result;
            _error = error;
            _status = status;
            // A null callback is allowed; completion is then visible only through IsCompleted.
            if (_callback != null)
            { 
                _callback(this);
            } 
        } 

        internal object End()
        {
            if (_error != null)
            {
                // The stored exception becomes the inner exception of the HttpException.
                throw new HttpException(null, _error); 
            }
            return _result; 
        } 

        /// <summary>
        /// Sets only the completed flag, leaving result, error and status as they were, and fires
        /// no callback.
        /// </summary>
        internal void SetComplete() 
        {
            _completed = true;
        }

        // 
        // IAsyncResult implementation
        // 

        public object AsyncState 
        {
            get { return _asyncState; }
        }

        public System.Threading.WaitHandle AsyncWaitHandle 
        {
            get { return null; } 
        } 

        public bool CompletedSynchronously 
        {
            get { return _completedSynchronously; }
        }

        internal Exception Error 
        {
            get { return _error; } 
        } 

        public bool IsCompleted 
        {
            get { return _completed; }
        }

        internal RequestNotificationStatus Status 
        {
            get { return _status; } 
        } 
    }
}
