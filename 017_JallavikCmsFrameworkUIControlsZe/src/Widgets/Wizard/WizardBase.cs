/*
 * Composite wizard control that collects its Step children and optional Summary and hands
 * navigation to a WizardStepManager rebuilt on every load. The current step's ID and a started
 * flag live in view state, so OnLoad can restore the position after a postback, and the manager's
 * change event writes each new ID back. Next, Previous, Go, Complete and CurrentStep all go
 * through that manager, so they only work after OnLoad. OnPreRender then shows just the current
 * step.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Web.UI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.Wizard
{
    [ParseChildren(typeof(WizardStep))]
    public abstract class WizardBase : CompositeWidgetBase, INamingContainer, ITemplate
    {
        #region Fields (4)

        /// <summary>
        /// Has no default delegate, so CanCancel and Exit do something only once a handler is
        /// attached.
        /// </summary>
        public event EventHandler Cancel;
        public event EventHandler Start = delegate { };
        public event EventHandler<WizardCompleteEventArgs> Finish = delegate { };

        private string currentStepIdViewStateKey = "CurrentStepId";
        private string startedViewStateKey = "WizardStarted";
        private List<Step> steps;
        private Summary summary;

        #endregion Fields

        #region Properties (9)

        [Browsable(false)]
        public WizardStep CurrentStep
        {
            get { return this.Manager.CurrentStep as WizardStep; }
        }

        [Browsable(false)]
        public bool CanCancel
        {
            get { return this.Cancel != null; }
        }

        [Browsable(false)]
        public bool IsFinished
        {
            get { return Manager.IsFinished; }
        }

        [Browsable(false)]
        public bool IsStarted
        {
            // Absent view state counts as false, so only the first load starts and activates the
            // wizard.
            get { return (bool)(this.ViewState[this.startedViewStateKey] ?? false); }
            set { this.ViewState[this.startedViewStateKey] = value; }
        }

        [Browsable(false)]
        public IEnumerable<Step> EnabledSteps
        {
            get
            {
                return Steps.Where(step => !step.Disabled);
            }
        }

        [Browsable(false)]
        public List<Step> Steps
        {
            get
            {
                if (this.steps == null)
                {
                    // Cached on first read, holding only direct Step children in control order.
                    this.steps = this.Controls.Cast<Control>().Where(control => control is Step).Cast<Step>().ToList();
                }
                return this.steps;
            }
        }

        [Browsable(false)]
        public Summary Summary
        {
            get
            {
                if (this.summary == null)
                {
                    // A null result is not cached, so the search repeats on each read while no
                    // Summary child exists.
                    this.summary = this.Controls.Cast<Control>().Where(control => control is Summary).Cast<Summary>().FirstOrDefault();
                }
                return this.summary;
            }
        }

        protected string CurrentStepId
        {
            get { return this.ViewState[this.currentStepIdViewStateKey] as string; }
            set { this.ViewState[this.currentStepIdViewStateKey] = value; }
        }

        protected WizardStepManager Manager { get; set; }

        #endregion Properties

        #region Methods (9)

        public void Complete()
        {
            Manager.Complete();
        }

        public void Exit()
        {
            this.OnCancel(EventArgs.Empty);
        }

        public void Go(string id)
        {
            Manager.Go(id);
        }

        public void InstantiateIn(Control container)
        {
            foreach (Step step in this.Steps)
            {
                step.InstantiateIn(container);
            }
            if (this.Summary != null)
            {
                this.Summary.InstantiateIn(container);
            }
        }

        public void Next()
        {
            Manager.Advance();
        }

        public void Previous()
        {
            Manager.Return();
        }

        protected void OnCancel(EventArgs e)
        {
            if (this.CanCancel)
            {
                this.Cancel(this, e);
            }
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // Start handlers run before Manager exists, so they cannot read CurrentStep.
            if (!IsStarted)
            {
                this.OnStart(EventArgs.Empty);
            }
            try
            {

                // A stored ID restores the position, and the manager substitutes another step if
                // that one is now disabled.
                if (!string.IsNullOrEmpty(CurrentStepId))
                {
                    Manager = new WizardStepManager(Steps.Cast<IWizardStep>().ToList(), Summary, CurrentStepId);
                }
                else
                {
                    Manager = new WizardStepManager(Steps.Cast<IWizardStep>().ToList(), Summary);
                    // The first enabled step's ID is saved at once, because the change handler
                    // below is not yet attached.
                    CurrentStepId = Manager.CurrentStep.ID;
                }
            }
            catch (Exception ex)
            {
                // Any construction failure, such as all steps being disabled, hides the wizard
                // before it is rethrown wrapped.
                this.Visible = false;
                throw new Exception("Steps are in an invalid state.", ex);
            }

            Manager.CurrentStepChanged += (sender, args) =>
            {
                CurrentStepId = (sender as WizardStepManager).CurrentStep.ID;
            };

            Manager.Finish += (sender, args) =>
            {
                this.Finish(sender, args);
            };

            // Activation runs once, and postbacks restore the step without reactivating it here.
            if (!IsStarted)
            {
                Manager.Activate();
                IsStarted = true;
            }
        }

        protected void OnStart(EventArgs e)
        {
            this.Start(this, e);
        }

        #endregion Methods
        protected override void OnPreRender(EventArgs e)
        {
            foreach (var step in Steps)
            {
                Step s = step;
                // Uses reference comparison with CurrentStep, so every other step is hidden and
                // unmarked.
                step.IsCurrent = step.Visible = (s == this.CurrentStep);
            }
            if (this.Summary != null)
            {
                // The summary shows only once the manager has moved to it after completion.
                this.Summary.IsCurrent = this.Summary.Visible = (this.CurrentStep == this.Summary);
            }
            base.OnPreRender(e);
        }
    }
}
