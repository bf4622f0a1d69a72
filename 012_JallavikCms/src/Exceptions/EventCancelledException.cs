using System;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Exceptions
{
    /// <summary>
    /// The exception that is thrown when a strategy cancels the action
    /// that triggered one of its events.
    /// </summary>
    public class EventCancelledException : CmsException
    {
        /// <summary>
        /// All three fields stay null unless the four-argument constructor or the setters fill
        /// them.
        /// </summary>
        string _strategyName = null;
        string _eventName = null;
        object _objectId = null;
        
        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.EventCancelledException"/> exception.
        /// </summary>
        public EventCancelledException()
            : this( string.Empty, new ValidationResults(), null )
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.EventCancelledException"/> exception.
        /// </summary>
        public EventCancelledException(string message)
            : this(message, new ValidationResults(), null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.EventCancelledException"/> exception.
        /// </summary>
        public EventCancelledException(string message, ValidationResults result)
            : this(message, result, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.EventCancelledException"/> exception.
        /// </summary>
        public EventCancelledException( string message, ValidationResults result, Exception innerException )
            : base( message, result, innerException )
        {
        }

        /// <summary>
        /// Chains to the message-only constructor, so ValidationResults is empty and there is no
        /// inner exception; only then are the strategy, event and object identity recorded.
        /// </summary>
        public EventCancelledException( string message, string strategyName, string eventName, object objectId )
            :this( message )
        {
            this._strategyName = strategyName;
            this._eventName = eventName;
            this._objectId = objectId;
        }

        /// <summary>
        /// The name of the <see cref="IStrategy"/> class that canceled the action.
        /// </summary>
        public string StrategyName
        {
            get { return _strategyName; }
            set { _strategyName = value; }
        }

        /// <summary>
        /// The name of the Jallavik engine pipeline event that called an Jallavik.Cms.Extensibility (EE) strategy.
        /// </summary>
        public string EventName
        {
            get { return _eventName; }
            set { _eventName = value; }
        }

        /// <summary>
        /// The object ID of the object for which the EE event was triggered.
        /// </summary>
        public object ObjectId
        {
            get { return _objectId; }
            set { _objectId = value; }
        }
    }

}
