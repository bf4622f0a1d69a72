namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// A summary step in a <see cref="Wizard"/>.  Optional
    /// </summary>
    public class Summary : Widgets.Wizard.WizardStep
    {
        #region Public Properties

        /// <summary>
        /// Marks this step as the summary; Wizard.CanGo refuses summary steps and StepListing only
        /// adds one on request.
        /// </summary>
        public override bool IsSummary
        {
            get
            {
                return true;
            }
        }

        #endregion Public Properties
    }
}
