namespace Jallavik.Cms.CampaignManagement
{
    using Jallavik.Cms.Common;

    /// <summary>
    /// Defines the action type of a call to action.
    /// </summary>
    public interface IActionTypeData
    {
        /// <summary>
        /// Gets or sets the text shown for the call to action.
        /// </summary>
        string Text { get; set; }

        /// <summary>
        /// Gets or sets the kind of action the call to action performs.
        /// </summary>
        CallToActionType CallToActionType { get; set; }
    }
}
