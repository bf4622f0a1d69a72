/*
 * Gives StrategyBase subclasses two empty, overridable hooks for deleting and updating an
 * activity, so each subclass overrides only what it needs.
 */
namespace Jallavik.Cms.Extensibility
{
	using Jallavik.Cms.Activity;

	/// <summary>
	/// Handles activity events for strategies
	/// </summary>
	public abstract class ActivityStrategy : StrategyBase
	{
		public ActivityStrategy() { }

		public virtual void OnAfterDeleteActivity(long id, CmsEventArgs eventArgs) { }
		public virtual void OnAfterUpdateActivity(ActivityData activity, CmsEventArgs eventArgs) { }
	}
}
