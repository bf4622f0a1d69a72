namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// A normal, primary step in a <see cref="Wizard"/>
    /// </summary>
    public class Step : Widgets.Wizard.WizardStep
    {
        #region Public Properties

        /// <summary>
        /// A regular step, counted in the step listing and in the completion checks of CanGo.
        /// </summary>
        public override bool IsSummary
        {
            get
            {
                return false;
            }
        }

        #endregion Public Properties
    }
}
