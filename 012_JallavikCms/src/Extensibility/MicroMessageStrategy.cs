/*
 * Declares empty Before and After hooks for adding, deleting and updating a micro message; add and
 * update receive a MicroMessageData, delete receives only an id.
 */
namespace Jallavik.Cms.Extensibility
{
	/// <summary>
	/// Handles micro message events for strategies
	/// </summary>
	public abstract class MicroMessageStrategy : StrategyBase
	{
		public MicroMessageStrategy() { }

		public virtual void OnBeforeAdd(MicroMessageData microMessageData, CmsEventArgs eventArgs) { }
		public virtual void OnAfterAdd(MicroMessageData microMessageData, CmsEventArgs eventArgs) { }

		public virtual void OnBeforeDelete(long id, CmsEventArgs eventArgs) { }
		public virtual void OnAfterDelete(long id, CmsEventArgs eventArgs) { }

		public virtual void OnBeforeUpdate(MicroMessageData microMessageData, CmsEventArgs eventArgs) { }
		public virtual void OnAfterUpdate(MicroMessageData microMessageData, CmsEventArgs eventArgs) { }
	}
}
