/*
 * Button and LinkButton subclasses that expose click and command handlers as settable properties,
 * so a handler can be attached by assigning a property. Each setter stores the delegate and also
 * subscribes it to the matching event of the base control.
 */
using System.ComponentModel;
using System.Web.UI.WebControls;
using System;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.EventBoundControls
{
    [Obsolete("Experimental - Do not use in production", false)]
    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public class Button : System.Web.UI.WebControls.Button
    {
        private EventHandler _boundClick;
        private CommandEventHandler _boundCommand;

        public EventHandler BoundClick
        {
            get { return _boundClick; }
            // Assigning again adds the new handler without removing the earlier one, so both stay
            // subscribed while the getter returns only the latest.
            set 
            { 
                _boundClick = value; 
                Click += value;
            }
        }

        public CommandEventHandler BoundCommand
        {
            get { return _boundCommand; }
            set
            { 
                _boundCommand = value; 
                Command += value;
            }
        }
    }

    [Obsolete("Experimental - Do not use in production", false)]
    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public class LinkButton : System.Web.UI.WebControls.LinkButton
    {
        private EventHandler _boundClick;
        private CommandEventHandler _boundCommand;

        public EventHandler BoundClick
        {
            get { return _boundClick; }
            // As in Button, earlier handlers stay subscribed when the property is reassigned.
            set
            {
                _boundClick = value; 
                Click += value;
            }
        }

        public CommandEventHandler BoundCommand
        {
            get { return _boundCommand; }
            set
            {
                _boundCommand = value; 
                Command += value;
            }
        }
    }
}
