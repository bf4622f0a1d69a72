/*
 * Carries a Cancel flag that Finish handlers set to block step completion.
 */
using System;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.Wizard
{
    public class WizardCompleteEventArgs : EventArgs
    {
        public bool Cancel { get; set; }
    }
}
