using System;

namespace Jallavik.Cms
{
    /// <summary>
    /// Cache node.
    /// </summary>
    /// <typeparam name="TKey">Cache node key.</typeparam>
    /// <typeparam name="TValue">Cache node value.</typeparam>
    class CacheNode<TKey, TValue>
    {
        private CacheNode<TKey, TValue> _next;
        private CacheNode<TKey, TValue> _prevoius;
        private TKey _key;
        private TValue _value;

        private DateTime _timeStamp;


        /// <summary>
        /// 
        /// Pointer to next node.
        /// </summary>
        public CacheNode<TKey, TValue> Next
        {
            get
            {
                return _next;
            }
            set
            {
                _next = value;
            }
        }
        /// <summary>
        /// 
        /// Pointer to the previous node.
        /// </summary>
        public CacheNode<TKey, TValue> Previous
        {
            get
            {
                return _prevoius;
            }
            set
            {
                _prevoius = value;
            }
        }
        /// <summary>
        /// 
        /// Node key.
        /// </summary>
        public TKey Key
        {
            get
            {

                return _key;
            }
            set
            {
                _key = value;
            }
        }
        /// <summary>
        /// 
        /// Node value.
        /// </summary>
        public TValue Value
        {
            get
            {

                return _value;
            }
            set
            {
                _value = value;
            }
        }
        /// <summary>
        /// Timestamp.
        /// </summary>
        public DateTime TimeStamp
        {
            get
            {
                return _timeStamp;
            }
            set
            {
                _timeStamp = value;
            }
        }


        /// <summary>
        /// 
        /// Construct a Cache node.
        /// </summary>
        /// <param name="key">Type of key.</param>
        /// <param name="value">Type of value.</param>
        public CacheNode(TKey key, TValue value)
        {
            _key = key;
            _value = value;
            // Recorded in UTC so the expiry arithmetic in Cache is not thrown off by time-zone or
            // daylight-saving changes.
            _timeStamp = DateTime.UtcNow;
        }
    }
}
