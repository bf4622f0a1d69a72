/*
 * Tracks the current step of an ordered WizardStepList plus an optional summary step, and moves it
 * forward, back, to a given ID or to completion. Every constructor ends in the list, summary and
 * ID constructor, which picks the start from an ID or else the first enabled step. Each assignment
 * to CurrentStep is validated and raises CurrentStepChanged. Advance, Return and Complete end by
 * activating the resulting step.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.Wizard
{
    public class WizardStepManager
    {
        private IWizardStep currentStep;

        public WizardStepManager(IEnumerable<IWizardStep> steps)
            : this(new WizardStepList(steps))
        { }

        public WizardStepManager(WizardStepList steps)
            : this(steps, (IWizardStep)null)
        { }

        public WizardStepManager(IEnumerable<IWizardStep> steps, string currentStepId)
            : this(new WizardStepList(steps), currentStepId)
        { }
        public WizardStepManager(WizardStepList steps, string currentStepId)
            : this(steps, (IWizardStep)null, currentStepId)
        { }

        public WizardStepManager(IEnumerable<IWizardStep> steps, IWizardStep summary)
            : this(new WizardStepList(steps), summary)
        { }

        public WizardStepManager(WizardStepList steps, IWizardStep summary)
            : this(steps, summary, null)
        { }

        public WizardStepManager(IEnumerable<IWizardStep> steps, IWizardStep summary, string currentStepId)
            : this(new WizardStepList(steps), summary, currentStepId)
        { }

        public WizardStepManager(WizardStepList steps, IWizardStep summary, string currentStepId)
        {
            // A null list becomes an empty one, and then a null ID leaves no enabled step, so
            // initialization throws.
            this.Steps = steps ?? new WizardStepList();
            this.SummaryStep = summary;
            InitializeCurrentStep(currentStepId);
        }

        public IWizardStep CurrentStep
        {
            get
            {
                return this.currentStep;
            }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException("CurrentStep");
                }

                // Membership is checked with Contains or by reference to the summary, and a
                // rejected value leaves the step unchanged and fires no event.
                if (!Steps.Contains(value) && SummaryStep != value)
                {
                    throw new ArgumentOutOfRangeException("CurrentStep", "CurrentStep must be SummaryStep or in Steps.");
                }

                this.currentStep = value;
                OnCurrentStepChanged(EventArgs.Empty);
            }
        }

        public bool CurrentStepIsFinish
        {
            get
            {
                // Compares only against enabled steps; with none, LastOrDefault gives null and the
                // flag is false while a step is current.
                return Steps.GetEnabledSteps().LastOrDefault() == CurrentStep;
            }
        }

        public bool CurrentStepIsStart
        {
            get
            {
                return Steps.GetEnabledSteps().FirstOrDefault() == CurrentStep;
            }
        }

        public bool IsFinished { get; set; }
        
            
        public WizardStepList Steps { get; set; }

        public IWizardStep SummaryStep { get; set; }

        public void Activate()
        {
            this.OnStart(EventArgs.Empty);
            // Re-runs the constructor's selection, so a step disabled since then is replaced
            // before activation.
            InitializeCurrentStep(this.CurrentStep.ID);
            CurrentStep.Activate();
        }

        public void Advance()
        {
            // A false Complete() keeps the wizard on the same step, which is still reactivated
            // below.
            if (!this.IsFinished && this.CurrentStep.Complete())
            {
                // When no following step is returned, the step is reassigned to itself, which
                // still raises CurrentStepChanged.
                CurrentStep = Steps.GetFollowingStep(CurrentStep.ID, true) ?? CurrentStep;
            }

            this.CurrentStep.Activate();
        }

        public void Complete()
        {
            if (!this.IsFinished)
            {
                var finalStep = Steps.GetEnabledSteps().LastOrDefault();
                if (finalStep == null)
                {
                    throw new NullReferenceException("Cannot complete wizard: there are no steps which are not disabled");
                }

                // Go advances one step at a time, so each step in between must complete, and a
                // failing one halts the walk short of finalStep.
                if (CurrentStep != finalStep)
                {
                    this.Go(finalStep.ID);
                }

                // Rechecked because Go may have stopped early; the final step must then complete
                // as well before Finish is raised.
                if (CurrentStep == finalStep && CurrentStep.Complete())
                {
                    var args = new WizardCompleteEventArgs();
                    OnFinish(args);
                    // A Finish handler that sets Cancel keeps the wizard unfinished on the final
                    // step.
                    if (!args.Cancel)
                    {
                        this.IsFinished = true;
                        // Without an enabled summary, the finished wizard stays on the final step.
                        if (this.SummaryStep != null && !this.SummaryStep.Disabled)
                        {
                            this.CurrentStep = this.SummaryStep;
                        }
                    }
                }
            }
            this.CurrentStep.Activate();
        }

        public void Go(string stepId)
        {
            if(!this.IsFinished)
            {
                IWizardStep stepToGoTo = Steps[stepId];
                bool goForward = this.IsAfterCurrentStep(stepToGoTo);

                IWizardStep lastStep = null;
                // Stops at the target or when a move leaves the step unchanged, for example after
                // a failing Complete. Going from step 1 to step 4, Advance runs up to three times.
                while (CurrentStep != stepToGoTo && CurrentStep != lastStep)
                {
                    lastStep = CurrentStep;
                    if (goForward)
                    {
                        this.Advance();
                    }
                    else
                    {
                        this.Return();
                    }
                }
            }
            else
            {
                CurrentStep.Activate();
            }
        }

        public bool IsAfterCurrentStep(IWizardStep step)
        {
            // Searches from the current step's index onward, so -1 means the target lies earlier
            // or is absent. With the current step at index 2 and the target at 0, the result is -1
            // and Go moves backward.
            return !(this.Steps.ToList().IndexOf(step, this.Steps.IndexOf(this.CurrentStep)) == -1);
        }

        public void Return()
        {
            if (!this.IsFinished)
            {
                CurrentStep = Steps.GetPrecedingStep(CurrentStep.ID, true) ?? CurrentStep;
            }
            this.CurrentStep.Activate();
        }

        protected void InitializeCurrentStep(string id)
        {
            IWizardStep step = null;
            if (id != null)
            {
                // A summary ID counts only while the summary is enabled; otherwise it is looked up
                // among the ordinary steps.
                if (SummaryStep != null && SummaryStep.ID == id && !SummaryStep.Disabled)
                {
                    step = SummaryStep;
                }
                else
                {
                    step = Steps[id];
                    // A disabled step is replaced by the result of GetPrecedingStep, and only when
                    // that is null by the result of GetFollowingStep.
                    if (step.Disabled)
                    {
                        step = Steps.GetPrecedingStep(id, true);
                    }

                    if (step == null)
                    {
                        step = Steps.GetFollowingStep(id, true);
                    }
                }
            }
            else
            {
                step = Steps.GetEnabledSteps().FirstOrDefault();
            }

            // Reached when no candidate remains, for instance when all steps are disabled.
            if (step == null)
            {
                throw new ArgumentOutOfRangeException("id", "A step could not be selected, because all steps are disabled.");
            }

            this.CurrentStep = step;
        }
        
        protected void OnCurrentStepChanged(EventArgs e)
        {
            CurrentStepChanged(this, e);
        }

        protected virtual void OnFinish(WizardCompleteEventArgs e)
        {
            this.Finish(this, e);
        }

        protected virtual void OnStart(EventArgs e)
        {
            this.Start(this, e);
        }

        /// <summary>
        /// Empty default delegates let the On methods raise events without a null check.
        /// </summary>
        public event EventHandler CurrentStepChanged = delegate { };
        public event EventHandler Start = delegate { };
        public event EventHandler<WizardCompleteEventArgs> Finish = delegate { };
        
    }
}
