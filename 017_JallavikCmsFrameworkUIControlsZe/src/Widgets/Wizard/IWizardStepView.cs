/*
 * Adds display state to a wizard step: flags for current, complete, pending, summary and valid,
 * plus a name, status text, an optional flag and a validation group. It also raises a
 * CurrentRender event.
 */
using System;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.Wizard
{
    public interface IWizardStepView : IWizardStep
    {
        event EventHandler CurrentRender;

        bool IsComplete { get; }
        bool IsCurrent { get; set; }
        bool IsPending { get; }
        bool IsSummary { get; set; }
        bool IsValid { get; }
        string Name { get; set; }
        bool Optional { get; set; }
        bool ShowStatus { get; }        
        string Status { get; set; }
        string ValidationGroup { get; set; }
    }
}
