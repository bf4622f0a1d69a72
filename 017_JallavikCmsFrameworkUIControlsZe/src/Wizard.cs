using System;
using System.ComponentModel;
using System.Drawing;
using System.Web.UI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.Wizard;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Control for building a UI for an ordered series of forms.
    /// </summary>
    [ToolboxBitmap(typeof(Message), "Resources.Jallavik.bmp")]
    [ToolboxData("<{0}:Wizard runat=\"server\"></{0}:Wizard>")]
    [Description("Control for building a UI for an ordered series of forms.")]
    public class Wizard : WizardBase
    {
        #region Constructors

        public Wizard()
            : base()
        {
            // Fixed class for this control; no setter exists, so ControlClass always reads this
            // value after construction.
            this.controlClass = "zenteto-wizard";
        }

        #endregion Constructors

        #region Properties

        private String controlClass = String.Empty;

        /// <summary>
        /// The class attribute for this control. It is hidden from the designer and documentation.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public String ControlClass
        {
            get { return this.controlClass; }
        }

        private String hideStepListingViewStateKey = "HideStepListing";

        /// <summary>
        /// Whether to hide the step listing.
        /// </summary>
        [DefaultValue(false)]
        [Description("Whether to hide the step listing.")]
        public Boolean HideStepListing 
        {
            // ViewState stores only what was set; a missing key falls back to false, matching the
            // DefaultValue attribute.
            get { return (Boolean)(this.ViewState[this.hideStepListingViewStateKey] ?? false); }
            set { this.ViewState[this.hideStepListingViewStateKey] = value; }
        }

        private String includeSummaryInStepListingViewStateKey = "IncludeSummaryInStepListing";

        /// <summary>
        /// Whether to include the summary, if any, in the step listing
        /// </summary>
        [DefaultValue(false)]
        [Description("Whether to include the summary, if any, in the step listing")]
        public Boolean IncludeSummaryInStepListing
        {
            get { return (Boolean)(this.ViewState[this.includeSummaryInStepListingViewStateKey] ?? false); }
            set { this.ViewState[this.includeSummaryInStepListingViewStateKey] = value; }
        }

        private String onCancelClientClickViewStateKey = "OnCancelClientClick";

        /// <summary>
        /// The OnClientClick for the Cancel button.
        /// </summary>
        public String OnCancelClientClick
        {
            get { return (String)this.ViewState[this.onCancelClientClickViewStateKey]; }
            set { this.ViewState[this.onCancelClientClickViewStateKey] = value; }
        }

        private String onCloseClientClickViewStateKey = "OnCloseClientClick";

        /// <summary>
        /// The OnClientClick for the Close button.
        /// </summary>
        public String OnCloseClientClick
        {
            get { return (String)this.ViewState[this.onCloseClientClickViewStateKey]; }
            set { this.ViewState[this.onCloseClientClickViewStateKey] = value; }
        }

        private String separatorViewStateKey = "Separator";

        /// <summary>
        /// Character or string to separate a step's status from its name
        /// </summary>
        [DefaultValue(":")]
        [Description("Character or string to separate a step's status from its name")]
        public String Separator
        {
            // An unset value falls back to ":"; setting null also restores ":" because of the null
            // fallback.
            get { return (String)(this.ViewState[this.separatorViewStateKey] ?? ":"); }
            set { this.ViewState[this.separatorViewStateKey] = value; }
        }

        [Browsable(false)]
        public Boolean ShowCancel
        {
            // Cancel shows only before the wizard finishes, and Close only after, so the two never
            // show together.
            get { return (this.CanCancel || !String.IsNullOrEmpty(this.OnCancelClientClick)) && !this.Manager.IsFinished; }
        }

        [Browsable(false)]
        public Boolean ShowClose
        {
            get { return (this.CanCancel || !String.IsNullOrEmpty(this.OnCloseClientClick)) && this.Manager.IsFinished; }
        }

        [Browsable(false)]
        public Boolean ShowFinish
        {
            get { return this.Manager.CurrentStepIsFinish && !this.Manager.IsFinished; }
        }

        [Browsable(false)]
        public Boolean ShowNext
        {
            // Next is hidden on the start step because Start takes its place there, and on the
            // finish step because Finish does.
            get { return !this.Manager.CurrentStepIsStart && !this.Manager.CurrentStepIsFinish && !this.Manager.IsFinished; }
        }

        [Browsable(false)]
        public Boolean ShowPrevious
        {
            get { return !this.Manager.CurrentStepIsStart && !this.Manager.IsFinished; }
        }

        [Browsable(false)]
        public Boolean ShowStart
        {
            get { return this.Manager.CurrentStepIsStart && !this.Manager.IsFinished; }
        }

        public IEnumerable<WizardStep> StepListing
        {
            get 
            {
                if (this.IncludeSummaryInStepListing && null != this.Summary && !this.Summary.Disabled)
                {
                    // Union also drops duplicates, so a summary that is already among EnabledSteps
                    // appears once.
                    return this.EnabledSteps.Union(new List<WizardStep> { this.Summary });
                }
                else
                {
                    return this.EnabledSteps;
                }
            }
        }

		/// <summary>
        /// Unlike other controls, a Wizard cannot take advantage of the Attributes collection to set
        /// the title attribute (or any other attribute that would otherwise be rendered by default).
        /// This means that the Attributes collection is actually separate from the properties and
        /// the rendering code, so having a property wrapping it doesn't actually do anything.
        /// </summary>
        [Browsable(false)]
        public override String ToolTip
        {
            get { return base.ToolTip; }
            set { base.ToolTip = value; }
        }

        #endregion Properties

        #region Public Methods

        public Boolean CanGo(IWizardStepView step)
        {
            // A step can be reached only when every enabled step before it is optional or
            // complete; the summary is never reachable this way. If the step ID is absent, all
            // enabled steps are checked.
            return !this.IsFinished && !step.IsSummary && this.EnabledSteps.TakeWhile(s => s.ID != step.ID).All(s => s.Optional || s.IsComplete);
        }

        public Boolean CausesValidation(IWizardStepView step)
        {
            // Validation runs only when moving forward past the current step, so going back does
            // not block on invalid input.
            return !this.IsFinished && this.Manager.IsAfterCurrentStep(step);
        }

        #endregion Public Methods

        #region Event Handlers

        protected override void OnInit(EventArgs e)
        {
            if (!this.DesignMode)
            {
                // The markup comes from a user control under the CMS template path and is added
                // before base.OnInit; in design mode neither the template nor base.OnInit runs.
                var service = ServiceFactory.CreateCmsContextService();
                var control = this.Page.LoadControl(service.ServerControlTemplatePath + "/ZenteTo/Wizard.ascx");
                this.Controls.Add(control);
                base.OnInit(e);
            }
        }

        #endregion Event Handlers
    }
}
