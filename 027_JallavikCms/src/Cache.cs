using System;
using System.Collections.Generic;

namespace Jallavik.Cms
{
    /// <summary>
    /// Size-limited, least-recently-used cache whose entries expire after a time threshold.
    /// </summary>
    /// <typeparam name="TKey"> Type of the key.</typeparam>
    /// <typeparam name="TValue">Type of the object accessible by the key</typeparam>
    class Cache<TKey, TValue>
    {
        private int _count;
        private int _size;
        private CacheNode<TKey, TValue> _head;
        private CacheNode<TKey, TValue> _tail;
        private readonly IDictionary<TKey, CacheNode<TKey, TValue>> _hashtable;
        /// <summary>
        /// 
        /// Time in seconds before an object can be removed from the cache.
        /// </summary>
        private int _expirationTreshold;

        /// <summary>
        /// Limit of the number of entries the cache will tolerate before trimming.
        /// </summary>
        /// <value>Can not be set to less than 1.</value>
        /// <exception cref="ArgumentOutOfRangeException">If you set the value to less than 1.</exception>
        public int Size
        {
            get
            {
                return _size;
            }
            set
            {
                if (value < 1)
                {
                    throw new ArgumentOutOfRangeException("value", "MaxSize must be at least 1");
                }
                _size = value;
            }
        }

        /// <summary>
        /// Count of current items in cache.
        /// </summary>
        public int Count
        {
            get { return _count; }
        }

        /// <summary>
        /// Cache accessor.
        /// </summary>
        public TValue this[TKey key]
        {
            // The indexer throws KeyNotFoundException for missing keys and skips the expiry check
            // that TryGetValue makes.
            get
            {
                var node = _hashtable[key];
                PromoteOrInsertNode(node);
                return node.Value;
            }
            set
            {
                var node = _hashtable[key];
                PromoteOrInsertNode(node);
                node.Value = value;
            }
        }

        public bool IsFull
        {
            get { return _count == _size; }
        }

        public Cache(int size)
        {
            _size = size;
            _hashtable = new Dictionary<TKey, CacheNode<TKey, TValue>>(size);
        }

        /// <summary>
        /// _expirationTreshold is in seconds. The one-argument constructor leaves it at 0, so any
        /// entry older than zero seconds fails TryGetValue.
        /// </summary>
        public Cache(int size,int expirationTresholdSeconds)
        {
            _size = size;
            _hashtable = new Dictionary<TKey, CacheNode<TKey, TValue>>(size);
            _expirationTreshold = expirationTresholdSeconds;
        }

        /// <summary>
        /// When full, the tail entry (least recently used) is evicted first so the count never goes
        /// past Size. A key already present makes Dictionary.Add throw after that eviction has
        /// already happened.
        /// </summary>
        public void Add(TKey key, TValue value)
        {
            // IsFull compares for equality, so lowering Size below Count stops eviction and the
            // cache keeps growing.
            if (IsFull)
            {
                _hashtable.Remove(_tail.Key);
                _tail = _tail.Previous;
                if (_tail != null)
                {
                    _tail.Next = null;
                }
                else
                {
                    _head = null;
                }
                _count--;
            }

            var node = new CacheNode<TKey, TValue>(key, value);
            PromoteOrInsertNode(node);
            _hashtable.Add(key, node);
            _count++;
        }
 

        public bool TryGetValue(TKey key, out TValue value)
        {
            CacheNode<TKey, TValue> node;

            if (_hashtable.TryGetValue(key, out node))
            {
                //Check if the object is expired.
                if ((DateTime.UtcNow - node.TimeStamp).TotalSeconds > _expirationTreshold)
                {
                    // Every node after this one in the list is older or less recently used, so the
                    // whole tail from here on is dropped at once.
                    Expire(node);
                    value = default(TValue);
                    return false;
                }

                // Unlinks the node from its current spot before it is moved to the head.
                if (node.Previous != null)
                {
                    node.Previous.Next = node.Next;
                }
                if (node.Next != null && node != _head)
                {
                    node.Next.Previous = node.Previous;
                }

                PromoteOrInsertNode(node);

                value = node.Value;
                return true;
            }
            value = default(TValue);
            return false;
        }

        public bool ContainsKey(TKey key)
        {
            return _hashtable.ContainsKey(key);
        }

        #region Private Methods

        /// <summary>
        /// Puts the node at the head of the list, which marks it as most recently used; the tail is
        /// always the next to be evicted.
        /// </summary>
        private void PromoteOrInsertNode(CacheNode<TKey, TValue> node)
        {
            if (_head == null)
            {
                _head = _tail = node;
                return;
            }

            // When the node is already the head, nothing is relinked, so the list is not made
            // circular.
            if (_head != node)
            {
                if (node.Previous != null)
                {
                    node.Previous.Next = node.Next;
                }

                // The Next neighbour's Previous link is updated here, and a node moved off the
                // tail moves _tail to its predecessor.
                if (node.Next != null)
                {
                    node.Next.Previous = node.Previous;
                }
                if (node == _tail)
                {
                    _tail = node.Previous;
                }
                node.Previous = null;
                node.Next = _head;
                _head.Previous = node;
                _head = node;
            }
        }
        /// <summary>
        /// 
        /// Expire a node and all subsequent nodes.
        /// </summary>
        /// <param name="node">Node to expire.</param>
        private void Expire(CacheNode<TKey,TValue> node)
        {
            // Recursion depth equals the number of nodes after this one, so expiring near the head
            // of a very large cache can run deep.
            if (node.Next != null)
            {
                Expire(node.Next);
            }
            _hashtable.Remove(node.Key);
            // The node is also removed from the lookup table, so the predecessor becomes the tail
            // and Count drops by one for each node removed.
            _tail = node.Previous;
            if (node.Previous != null)
            {
                node.Previous.Next = null;
            }
            else
            {
                _head = null;
            }
            _count--;
        }
        #endregion
    }
}
