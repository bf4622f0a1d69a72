/*
 * Offers empty, overridable hooks for message board add, update, delete, reply and approval, each
 * with a CmsEventArgs.
 */
namespace Jallavik.Cms.Extensibility
{
	/// <summary>
	/// Handles message board events for strategies
	/// </summary>
	public abstract class MessageBoardStrategy : StrategyBase
	{
		public MessageBoardStrategy() { }

		public virtual void OnAdd(MessageBoardData messageBoardData, CmsEventArgs eventArgs) { }
		public virtual void OnUpdate(MessageBoardData messageBoardData, CmsEventArgs eventArgs) { }
		public virtual void OnDelete(long id, CmsEventArgs eventArgs) { }

		public virtual void OnAfterReplyAdd(MessageBoardData messageBoardData, CmsEventArgs eventArgs) { }
		public virtual void OnMessageApprove(MessageBoardData messageBoardData, CmsEventArgs eventArgs) { }

		/// <summary>
		/// OnAfterUpdate and OnAfterDelete are separate methods from OnUpdate and OnDelete, so
		/// overriding one leaves the other a no-op.
		/// </summary>
		public virtual void OnAfterUpdate(MessageBoardData messageBoardData, CmsEventArgs eventArgs) { }
		public virtual void OnAfterDelete(long id, CmsEventArgs eventArgs) { }
	}
}
