/*
 * Offers empty Before and After hooks for adding and updating a discussion topic and for adding a
 * reply, each with a CmsEventArgs.
 */
namespace Jallavik.Cms.Extensibility
{
	/// <summary>
	/// Handles forum events for strategies
	/// </summary>
	public abstract class ForumStrategy : StrategyBase
	{
		public ForumStrategy() { }

		public virtual void OnBeforeAddTopic(DiscussionTopic topic, CmsEventArgs eventArgs) { }
		public virtual void OnAfterAddTopic(DiscussionTopic topic, CmsEventArgs eventArgs) { }

		public virtual void OnBeforeUpdateTopic(DiscussionTopic topic, CmsEventArgs eventArgs) { }
		public virtual void OnAfterUpdateTopic(DiscussionTopic topic, CmsEventArgs eventArgs) { }

		/// <summary>
		/// A topic reply is passed as TaskData, not DiscussionTopic, so an override must handle
		/// that type.
		/// </summary>
		public virtual void OnBeforeAddTopicReply(TaskData topicReply, CmsEventArgs eventArgs) { }
		public virtual void OnAfterAddTopicReply(TaskData topicReply, CmsEventArgs eventArgs) { }
	}
}
