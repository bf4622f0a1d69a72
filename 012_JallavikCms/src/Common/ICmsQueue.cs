namespace Jallavik.Cms.Common
{
    /// <summary>
    /// Generic queuing methods for CMS.
    /// </summary>
    /// <typeparam name="T">Any class.</typeparam>
    public interface ICmsQueue<T>
    {
        /// <summary>
        /// Puts an item onto a queue.
        /// </summary>
        /// <param name="item">Item to queue.</param>
        void Queue(T item);

        /// <summary>
        /// Gets the next item off a queue and "dequeues" it.
        /// </summary>
        /// <returns>The item just dequeued.</returns>
        T Dequeue();
    }
}
