namespace Jallavik.Cms.Extensibility
{
	/// <summary>
	/// Handles rating events for strategies
	/// </summary>
	public abstract class RatingStrategy : StrategyBase
	{
		/// <summary>
		/// After-only. Delete reports just the rating ID.
		/// </summary>
		public RatingStrategy() { }

		public virtual void OnAfterDeleteRating(long id, CmsEventArgs eventArgs) { }
		public virtual void OnAfterUpdateRating(RatingData ratingData, CmsEventArgs eventArgs) { }
	}
}
