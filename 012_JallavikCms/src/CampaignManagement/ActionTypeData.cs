namespace Jallavik.Cms.CampaignManagement
{
    using System;
    using System.ServiceModel;

    [Serializable]
    [ServiceKnownType(typeof(ButtonCTAData))]
    [ServiceKnownType(typeof(ImageCTAData))]
    [ServiceKnownType(typeof(TextLinkCTAData))]
    [ServiceKnownType(typeof(ActionTypeData))]
    public abstract class ActionTypeData : IActionTypeData
    {
        /// <summary>
        /// Only subclasses can run this because the class is abstract. Omitting the argument leaves
        /// Text as an empty string rather than null.
        /// </summary>
        public ActionTypeData(string actionText = "")
        {
            Text = actionText;
        }

        /// <summary>
        /// Gets or sets the Text.
        /// </summary>
        /// <value>The Text.</value>
        public string Text { get; set; }

        /// <summary>
        /// Gets or sets the CallToActionType.
        /// </summary>
        /// <value>The CallToActionType.</value>
        public virtual Jallavik.Cms.Common.CallToActionType CallToActionType { get; set; }
    }
}
