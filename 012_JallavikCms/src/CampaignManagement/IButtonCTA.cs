namespace Jallavik.Cms.CampaignManagement
{
    /// <summary>
    /// Defines the properties of a button call to action.
    /// </summary>
    public interface IButtonCTA
    {
        /// <summary>
        /// Styles for a button call to action; IsInheritPageStyles says whether the page styles are
        /// used.
        /// </summary>
        string ButtonColor { get; set; }

        string ButtonStyle { get; set; }

        bool IsInheritPageStyles { get; set; }

        string FontSize { get; set; }

        string FontColor { get; set; }

        string FontFamily { get; set; }
    }
}
