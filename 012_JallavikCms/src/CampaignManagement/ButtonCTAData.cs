namespace Jallavik.Cms.CampaignManagement
{
    using Jallavik.Cms.Common;
    using System;

    /// <summary>
    /// Colour, style and font values are plain strings with no format checks here.
    /// IsInheritPageStyles defaults to false.
    /// </summary>
    [Serializable]
    public class ButtonCTAData : ActionTypeData, IButtonCTA
    {
        /// <summary>
        /// Text starts as an empty string rather than null.
        /// </summary>
        public ButtonCTAData() : base("")
        {
            base.CallToActionType = CallToActionType.Button;
        }

        public ButtonCTAData(string text) : base(text)
        {
            base.CallToActionType = CallToActionType.Button;
        }

        /// <summary>
        /// Gets or sets the ButtonColor.
        /// </summary>
        /// <value>The ButtonColor.</value>
        public string ButtonColor { get; set; }

        /// <summary>
        /// Gets or sets the ButtonStyle.
        /// </summary>
        /// <value>The ButtonStyle.</value>
        public string ButtonStyle { get; set; }

        /// <summary>
        /// Gets or sets the IsInheritPageStyles.
        /// </summary>
        /// <value>The IsInheritPageStyles.</value>
        public bool IsInheritPageStyles { get; set; }

        /// <summary>
        /// Gets or sets the FontSize.
        /// </summary>
        /// <value>The FontSize.</value>
        public string FontSize { get; set; }

        /// <summary>
        /// Gets or sets the FontColor.
        /// </summary>
        /// <value>The FontColor.</value>
        public string FontColor { get; set; }

        /// <summary>
        /// Gets or sets the FontFamily.
        /// </summary>
        /// <value>The FontFamily.</value>
        public string FontFamily { get; set; }

        /// <summary>
        /// Gets the CallToActionType.
        /// </summary>
        /// <value>The CallToActionType.</value>
        public override CallToActionType CallToActionType
        {
            // This getter always returns Button. Values assigned through the inherited setter,
            // including the ones these constructors store, are kept but never read back.
            get
            {
                return CallToActionType.Button;
            }
        }
    }
}
