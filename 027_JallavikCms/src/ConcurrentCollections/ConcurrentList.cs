/*
 * Wraps a List<T> behind one ReaderWriterLockSlim, so many threads can read at once while each
 * change gets exclusive access. Lookups take the read lock and mutations take the write lock.
 * Every lock is released in a finally block, so a List exception such as a bad index still frees
 * it. The query helpers copy the list under the read lock and run the caller's delegate on that
 * copy after the lock is released. Each member locks only for its own call, so a sequence of calls
 * is not atomic as a whole.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.ConcurrentCollections
{
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading;
    using System.Collections.ObjectModel;
    internal class ConcurrentList<T> 
    {
        /// <summary>
        /// Touched only while cacheLock is held, apart from the constructors, which do not lock.
        /// </summary>
        List<T> _internalList;
        /// <summary>
        /// A default ReaderWriterLockSlim does not allow recursion, so no path may call back into a
        /// locking member of this list while it already holds the lock.
        /// </summary>
        ReaderWriterLockSlim cacheLock = new ReaderWriterLockSlim();

        public ConcurrentList()
        {
           _internalList = new List<T>();
        }

        public ConcurrentList(IEnumerable<T> initValues)
        {
            _internalList = new List<T>(initValues);
        }

        public ConcurrentList(int initSize)
        {
            _internalList = new List<T>(initSize);
        }

        public int IndexOf(T item)
        {
            cacheLock.EnterReadLock();
            try
            {
                return _internalList.IndexOf(item);
            }
            finally
            {
                cacheLock.ExitReadLock();
            }
        }

        /// <summary>
        /// The write lock keeps readers from seeing the list while elements shift. An index outside
        /// 0..Count makes List throw, and the finally block still releases the lock.
        /// </summary>
        public void Insert(int index, T item)
        {
            cacheLock.EnterWriteLock();
            try
            {
                 _internalList.Insert(index,item);
            }
            finally
            {
                cacheLock.ExitWriteLock();
            }
        }

        public void RemoveAt(int index)
        {
            cacheLock.EnterWriteLock();
            try
            {
                _internalList.RemoveAt(index);
            }
            finally
            {
                cacheLock.ExitWriteLock();
            }
        }

        /// <summary>
        /// The getter and setter lock separately, so another writer can run between a get and a
        /// later set on the same index.
        /// </summary>
        public T this[int index]
        {
            get
            {
                cacheLock.EnterReadLock();
                try
                {
                    return _internalList[index];
                }
                finally
                {
                    cacheLock.ExitReadLock();
                }
            }
            set
            {
                cacheLock.EnterWriteLock();
                try
                {
                    _internalList[index] = value;
                }
                finally
                {
                    cacheLock.ExitWriteLock();
                }
            }
        }

        public void Add(T item)
        {
            cacheLock.EnterWriteLock();
            try
            {
                _internalList.Add(item);
            }
            finally
            {
                cacheLock.ExitWriteLock();
            }
        }

        public void Clear()
        {
            cacheLock.EnterWriteLock();
            try
            {
                _internalList.Clear();
            }
            finally
            {
                cacheLock.ExitWriteLock();
            }
        }

        public bool Contains(T item)
        {
            cacheLock.EnterReadLock();
            try
            {
                return _internalList.Contains(item);
            }
            finally
            {
                cacheLock.ExitReadLock();
            }
        }

        public void CopyTo(T[] array, int arrayIndex)
        {
            cacheLock.EnterReadLock();
            try
            {
                _internalList.CopyTo(array, arrayIndex);
            }
            finally
            {
                cacheLock.ExitReadLock();
            }
        }

        public int Count
        {
            get
            {
                cacheLock.EnterReadLock();
                try
                {
                    return _internalList.Count;
                }
                finally
                {
                    cacheLock.ExitReadLock();
                }
            }

        }

        public bool IsReadOnly
        {
            get { return false; }
        }

        /// <summary>
        /// Takes the write lock even when the item turns out to be absent, in which case it returns
        /// false and the list is unchanged.
        /// </summary>
        public bool Remove(T item)
        {
            cacheLock.EnterWriteLock();
            try
            {
                return _internalList.Remove(item);
            }
            finally
            {
                cacheLock.ExitWriteLock();
            }
        }

        /// <summary>
        /// Copies under the read lock and tests the predicate after release. A predicate that calls
        /// back into this list therefore avoids lock recursion, and a slow predicate does not block
        /// writers.
        /// </summary>
        public T FirstOrDefault(Func<T, bool> predicate)
        {
            List<T> copy=null;
            cacheLock.EnterReadLock();
            try
            {

                copy= new List<T>(_internalList);
            }
            finally
            {
                cacheLock.ExitReadLock();
            }
            // Returns default(T) when nothing matches, including when the list is empty.
            return copy.FirstOrDefault<T>(predicate);
        }

        public DateTime Min(Func<T, DateTime> Selector)
        {
            List<T> copy = null;
            cacheLock.EnterReadLock();
            try
            {

                copy = new List<T>(_internalList);
            }
            finally
            {
                cacheLock.ExitReadLock();
            }
            // Enumerable.Min over DateTime throws InvalidOperationException when the copy is
            // empty.
            return copy.Min<T, DateTime>(Selector);
        }

        public IEnumerable<T> Where(Func<T, bool> predicate)
        {
            List<T> copy = null;
            cacheLock.EnterReadLock();
            try
            {

                copy = new List<T>(_internalList);
            }
            finally
            {
                cacheLock.ExitReadLock();
            }
            // Where is evaluated lazily, but it enumerates the private copy, so later changes to
            // this list never appear in the result.
            return copy.Where(predicate);

        }

        public ReadOnlyCollection<T> getReadOnlyCollection()
        {
            List<T> copy = null;
            cacheLock.EnterReadLock();
            try
            {
                copy = new List<T>(_internalList);
                
            }
            finally
            {
                cacheLock.ExitReadLock();
            }
            // Wraps the copy rather than _internalList, so the returned view is a fixed snapshot
            // that later writes do not alter.
            return new ReadOnlyCollection<T>(copy);
        }

    }


    
}
