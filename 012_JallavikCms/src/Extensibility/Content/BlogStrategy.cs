using System.Linq;

namespace Jallavik.Cms.Extensibility.Content
{
    /// <summary>
    /// Provides a base class for Blog Post and Comment extensibility points.
    /// Create a class that inherits from this class and code your 
    /// custom logic into the appropriate methods.
    /// </summary>
    public abstract class BlogStrategy : StrategyBase
    {
        /// <summary>
        /// All hooks default to no-op. Before hooks may change the data before it is saved; after
        /// hooks see data that is already stored.
        /// </summary>
        public BlogStrategy()
            : base()
        {
        }

        /// <summary>
        /// Occurs after the user clicks the Submit button on a new comment.
        /// Custom extension can act on new comment data by performing 
        /// an action after the data has been saved (e.g., sending a notification
        /// to an admin when a new comment is saved).
        /// </summary>
        public virtual void OnAfterAddBlogComment(BlogComment comment, CmsEventArgs args)
        { }

        /// <summary>
        /// Runs after a new blog post has been saved; changing the data here does not change what
        /// was stored.
        /// </summary>
        public virtual void OnAfterAddBlogPost(ContentData data, CmsEventArgs args) { }

        /// <summary>
        /// Occurs when a user clicks the Add button to add a new blog post to the system.
        /// Extension logic fires before the blog post is saved. Extension logic can modify
        /// the data object (ContentData).
        /// </summary>
        public virtual void OnBeforeAddBlogPost(ContentData data, CmsEventArgs args) { }

        /// <summary>
        /// Occurs when a blog post is published.
        /// Extension logic fires before the blog post is published and 
        /// can modify the data object (ContentData).
        /// </summary>
        public virtual void OnBeforePublishBlogPost(ContentData data, CmsEventArgs args) { }

        /// <summary>
        /// Occurs after a blog post is published.
        /// Extension logic fires after the blog post has been published.
        /// </summary>
        public virtual void OnAfterPublishBlogPost(ContentData data, CmsEventArgs args) { }

        /// <summary>
        /// Occurs when a blog post is modified.
        /// Extension logic fires before the updates are saved and 
        /// can modify the data object (ContentData).
        /// </summary>
        public virtual void OnBeforeUpdateBlogPost(ContentData data, CmsEventArgs args) { }

        /// <summary>
        /// Occurs after a blog post is modified.
        /// Extension logic fires after the blog post has been modified.
        /// </summary>
        public virtual void OnAfterUpdateBlogPost(ContentData data, CmsEventArgs args) { }

        /// <summary>
        /// Occurs when a blog comment is modified.
        /// Extension logic fires before the updates are saved and 
        /// can modify the data object (comment).
        /// </summary>
        public virtual void OnBeforeUpdateBlogComment(BlogComment data, CmsEventArgs args) { }

        /// <summary>
        /// Occurs after a blog comment is modified.
        /// Extension logic fires after the updates are saved.
        /// </summary>
        public virtual void OnAfterUpdateBlogComment(BlogComment data, CmsEventArgs args) { }
    }
}
