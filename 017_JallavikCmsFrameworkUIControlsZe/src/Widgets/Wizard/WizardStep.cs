using System;
using System.ComponentModel;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.Wizard;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.Wizard
{
    /// <summary>
    /// A step for a multi step input.
    /// </summary>
    [ParseChildren(
    /* Don't run ASP.NET inner property parser. */
    true,
    /* Name of the inner property we want to define to hold our markup. */
    "StepTemplate")]
    [PersistChildren(false)]
    public abstract class WizardStep : CompositeControl, IWizardStepView, IWizardStep, ITemplate
    {
        /// <summary>
        /// Each key names a ViewState slot, so changing a key loses the values saved under the old
        /// one across postbacks.
        /// </summary>
        private string isCompleteViewStateKey = "IsComplete";
        private string disabledViewStateKey = "Disabled";
        private string idViewStateKey = "Id";
        private string nameViewStateKey = "Name";
        private string optionalViewStateKey = "Optional";
        private string statusViewStateKey = "Status";
        private string validationGroupViewStateKey = "ValidationGroup";

        /// <summary>
        /// Indicates whether the step is disabled and should be excluded from the wizard process.
        /// </summary>
        [Description("Whether this step is disabled and should be excluded from the wizard process.")]
        public bool Disabled
        {
            get
            {
                // An unset slot reads as false.
                return (bool)(ViewState[disabledViewStateKey] ?? false);
            }
            set { ViewState[disabledViewStateKey] = value; }
        }

        /// <summary>
        /// Gets or sets the ID of the step in the wizard. This is the programmatic identifier assigned
        /// to the control. 
        /// </summary>
        [Description("The ID of the step in the wizard and the programmatic identifier assigned to the control")]
        public override string ID
        {
            // ID is stored in ViewState, so it is not available until ViewState is loaded or set.
            get { return (string)ViewState[idViewStateKey]; }
            set { ViewState[idViewStateKey] = value; }
        }

        /// <summary>
        /// Indicates whether the step is complete.
        /// </summary>
        [Browsable(false)]
        public bool IsComplete
        {
            get
            {
                return (bool)(ViewState[isCompleteViewStateKey] ?? false);
            }
        }

        /// <summary>
        /// Indicates whether the step is the current step of the wizard.
        /// </summary>
        [Browsable(false)]
        public bool IsCurrent { get; set; }

        /// <summary>
        /// Indicates whether the step is pending input from the user.
        /// </summary>
        [Browsable(false)]
        public bool IsPending
        {
            // A step that is complete is never pending, even when it is current.
            get { return !this.IsComplete && !this.IsCurrent; }
        }

        /// <summary>
        /// Flag indicating whether this step is the summary page.
        /// </summary>
        [Browsable(false)]
        public virtual bool IsSummary { get; set; }

        /// <summary>
        /// Validate the user's input on this step in the wizard process. Validator and validation group
        /// attributes set on the step determine whether it is considered valid. A step with no assigned 
        /// validator or group is considered valid by default.
        /// </summary>
        [Browsable(false)]
        public bool IsValid
        {
            get
            {
                // The step is made visible for validation, since hidden validators do not run, and
                // then restored.
                bool oldVis = Visible;
                Visible = true;
                if (String.IsNullOrEmpty(ValidationGroup))
                {
                    // Without a validation group, every validator on the page is checked, not only
                    // this step's.
                    Page.Validate();
                }
                else
                {
                    Page.Validate(ValidationGroup);
                }
                Visible = oldVis;
                // Page.IsValid reflects all validators run so far in the request, not only this
                // step's.
                return Page.IsValid;
            }
        }

        /// <summary>
        /// Gets or sets the name to display for this step. This value is used
        /// to populate the header text displayed for each step in the summary page.
        /// </summary>
        [Description("The name to display for this step.")]
        public string Name
        {
            get { return (string)ViewState[nameViewStateKey]; }
            set { ViewState[nameViewStateKey] = value; }
        }

        /// <summary>
        /// Indicates whether the step is optional. An Optional step to the wizard is a 
        /// cue for the wizard to allow the user to attempt to skip past it. If the step
        /// fails to validate or is cancelled by the step implementation, a user will still
        /// be unable to bypass this step.
        /// </summary>
        [Description("This is a cue for the wizard to allow the user to attempt to skip past it. If the step fails to validate or is cancelled by the, a user will still be unable to bypass this step")]
        public bool Optional
        {
            get
            {
                return (bool)(ViewState[optionalViewStateKey] ?? false);
            }
            set { ViewState[optionalViewStateKey] = value; }
        }

        /// <summary>
        /// Indicates whether there is a non-empty value in the Status property. 
        /// </summary>
        public bool ShowStatus
        {
            get { return !String.IsNullOrEmpty(this.Status); }
        }

        /// <summary>
        /// Gets or sets the status text.
        /// </summary>
        [Browsable(false)]
        public string Status
        {
            get
            {
                return (string)ViewState[statusViewStateKey];
            }
            set { ViewState[statusViewStateKey] = value; }
        }

        /// <summary>
        /// Gets or sets the template for the wizard step.
        /// </summary>
        [Browsable(false)]
        [PersistenceMode(PersistenceMode.InnerDefaultProperty),
            DefaultValue(typeof(ITemplate), ""),
            Description("Wizard step template"),
            TemplateContainer(typeof(WizardBase)),
            TemplateInstance(TemplateInstance.Single)]
        public ITemplate StepTemplate
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the optional validation group associated with this step.
        /// </summary>
        [Description("The validation group for the step.")]
        public string ValidationGroup
        {
            get
            {
                return (string)ViewState[validationGroupViewStateKey];
            }
            set { ViewState[validationGroupViewStateKey] = value; }
        }

        /// <summary>
        /// Called by wizard to process activate step.
        /// </summary>
        public void Activate()
        {
            this.OnStart(new EventArgs());
        }

        /// <summary>
        /// Attempt to complete the wizard step. First, step is validated. Then, Complete method is called
        /// on step to determine if implemention allows completion.
        /// </summary>
        /// <returns></returns>
        public bool Complete()
        {
            // The flag is reset first, so a failed or cancelled attempt leaves the step incomplete
            // even if it was complete before.
            SetComplete(false);
            if (IsValid)
            {
                var completeEvent = new WizardCompleteEventArgs();
                OnFinish(completeEvent);
                // A Finish handler can veto completion by setting Cancel.
                if (!completeEvent.Cancel)
                {
                    SetComplete(true);
                }
            }
            return IsComplete; // return the value of our Complete flag.
        }

        /// <summary>
        /// Called by wizard to dynamically instantiate the step.
        /// </summary>
        /// <param name="container"></param>
        public void InstantiateIn(global::System.Web.UI.Control container)
        {
            // The step is added to the container before the template is instantiated into it.
            // StepTemplate must be set, or this throws.
            container.Controls.Add(this);
            this.StepTemplate.InstantiateIn(this);
        }

        /// <summary>
        /// Raises the CurrentRender event. You can override this delegate to customize
        /// behavior or simply handle the CurrentRender event in this control/container.
        /// </summary>
        /// <param name="e"></param>
        protected virtual void OnCurrentRender(EventArgs e)
        {
            // The events start with empty delegates, so raising them needs no null check.
            CurrentRender(this, e);
        }

        /// <summary>
        /// Raises the Finish event. You can override this delegate to customize
        /// behavior or simply handle the Finish event in this control/container.
        /// </summary>
        /// <param name="e"></param>
        protected virtual void OnFinish(WizardCompleteEventArgs e)
        {
            Finish(this, e);
        }

        /// <summary>
        /// Called when the control is pre-rendered by ASP.NET.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPreRender(EventArgs e)
        {
            // handle current render event for the current step.
            if (this.IsCurrent)
            {
                this.OnCurrentRender(e);
            }
            base.OnPreRender(e);
        }

        /// <summary>
        /// Raises the start event. Implementing classes may override this method to
        /// perform any setup tasks.
        /// </summary>
        /// <param name="e"></param>
        protected virtual void OnStart(EventArgs e)
        {
            Start(this, e);
        }

        /// <summary>
        /// Utility method, sets the complete flag for the step.
        /// </summary>
        /// <param name="complete"></param>
        private void SetComplete(bool complete)
        {
            ViewState[isCompleteViewStateKey] = complete;
        }

        #region IWizardStepView Members

        /// <summary>
        /// Handle current render event for the step.
        /// </summary>
        public event EventHandler CurrentRender = delegate { };

        /// <summary>
        /// Handle finish event for the step.
        /// </summary>
        public event EventHandler<WizardCompleteEventArgs> Finish = delegate { };

        /// <summary>
        /// Handle start event for the step.
        /// </summary>
        public event EventHandler Start = delegate { };

        #endregion
    }
}
