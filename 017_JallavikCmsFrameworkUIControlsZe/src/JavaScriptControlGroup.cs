using System;
using System.Collections.Generic;
using System.ComponentModel;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Marked obsolete without error, so using it compiles with only a warning.
    /// </summary>
    [
    EditorBrowsable(EditorBrowsableState.Never),
    Browsable(false),
    Obsolete("Experimental - Do not use in production", false)
    ]
    public class JavaScriptControlGroup : JavaScriptGroupBase<JavaScriptControlGroup>
    {
        protected string _triggerIDs;
        protected string _events;

        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        protected override string DefaultTemplate
        {
            get { return "JavaScriptControlGroup.ascx"; }
        }

        /// <summary>
        /// The ID(s) of the associated trigger controls for the group. This can be a comma-separated list.
        /// Acceptable values are the IDs of a server control or client element.
        /// </summary>
        /// <remarks>
        /// This property is intended to replace the AssociatedControlID
        /// </remarks>
        public string AssociatedTriggerIDs
        {
            get { return _triggerIDs ?? string.Empty; }
            set { _triggerIDs = value; }
        }

        public string AssociatedEvents
        {
            get { return _events ?? string.Empty; }
            set { _events = value; }
        }

        /// <summary>
        /// Retrieves client IDs from associated server control IDs
        /// </summary>
        /// <returns>client IDs from associated server control IDs</returns>
        protected IEnumerable<string> GetTriggerIDs()
        {
            // An empty list yields a single empty string rather than nothing, so consumers always
            // see at least one entry.
            if (string.IsNullOrEmpty(AssociatedTriggerIDs))
            {
                yield return string.Empty;
            }
            else
            {
                // Each entry is resolved to a server control's ClientID when one matches,
                // otherwise kept as a client element ID. For "btnSave, footer" the first may
                // become its rendered client ID and "footer" stays as is.
                var ids = AssociatedTriggerIDs.Split(",".ToCharArray());
                foreach(var id in ids)
                {
                    var control = ValidationUtilities.GetAssociatedControl(this, id.Trim());
                    // The entry is trimmed before lookup, so surrounding spaces do not stop a
                    // match.
                    yield return (control != null ? control.ClientID : id).Trim();
                }
            }
        }

        protected IEnumerable<string> GetEvents()
        {
            // Same rule as trigger IDs: empty input yields one empty string.
            if (string.IsNullOrEmpty(AssociatedEvents))
            {
                yield return string.Empty;
            }
            else
            {
                var events = AssociatedEvents.Split(",".ToCharArray());
                foreach (var id in events)
                {
                    yield return id.Trim();
                }
            }
        }

        /// <summary>
        /// Registers JavaScript and CSS resources.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnInit(EventArgs e)
        {
            if (!this.DesignMode)
            {
                base.OnInit(e);
            }
        }

        /// <summary>
        /// Fills the shared metadata each time it is called, so the latest property values win.
        /// </summary>
        public override JavaScriptGroupMetaData GetMetaData()
        {
            MetaData.AssociatedTargetIDs = GetTargetIDs();
            MetaData.AssociatedTargetCssClasses = GetTargetCssClasses();
            MetaData.AssociatedTriggerIDs = GetTriggerIDs();
            MetaData.AssociatedEvents = GetEvents();

            return base.GetMetaData();
        }

        /// <summary>
        /// Collects the group's metadata before loading.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnLoad(EventArgs e)
        {
            // Metadata is gathered at load so property values set in markup or during init are
            // captured before the base load runs.
            GetMetaData();

            base.OnLoad(e);
        }
    }
}
