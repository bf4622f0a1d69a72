/*
 * Lets a StrategyBase subclass react to activity comment deletes and updates by overriding hooks
 * whose default bodies are empty.
 */
namespace Jallavik.Cms.Extensibility
{
	using Jallavik.Cms.Activity;

	/// <summary>
	/// Handles activity comment events for strategies
	/// </summary>
	public abstract class ActivityCommentStrategy : StrategyBase
	{
		public ActivityCommentStrategy() { }

		public virtual void OnAfterDeleteActivityComment(long id, CmsEventArgs eventArgs) { }
		public virtual void OnAfterUpdateActivityComment(ActivityCommentData activity, CmsEventArgs eventArgs) { }
	}
}
