namespace Jallavik.Cms.Extensibility
{
	/// <summary>
	/// Handles content rating events for strategies
	/// </summary>
	public abstract class ContentRatingStrategy : StrategyBase
	{
		/// <summary>
		/// After-only. A deleted rating is given only by its ID.
		/// </summary>
		public ContentRatingStrategy() { }

		public virtual void OnAfterDeleteContentRating(long id, CmsEventArgs eventArgs) { }
		public virtual void OnAfterUpdateContentRating(ContentRatingData contentRating, CmsEventArgs eventArgs) { }
	}
}
