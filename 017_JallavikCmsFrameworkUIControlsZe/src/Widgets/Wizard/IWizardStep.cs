/*
 * Wizard step contract: a step can be activated, report completion, and be disabled. It raises
 * Start, and raises Finish with WizardCompleteEventArgs.
 */
using System;

using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.Wizard
{
    public interface IWizardStep
    {
        event EventHandler<WizardCompleteEventArgs> Finish;
		event EventHandler Start;

        bool Disabled { get; set; }
        string ID { get; set; }

		void Activate();
		bool Complete();
	}
}
