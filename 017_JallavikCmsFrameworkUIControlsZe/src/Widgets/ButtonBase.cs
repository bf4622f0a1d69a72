namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System;
    using System.ComponentModel;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    /// <summary>
    /// ButtonBase control.
    /// </summary>
    [ParseChildren(ChildrenAsProperties = true, DefaultProperty = "Text")]
    public abstract class ButtonBase : InitializingWidgetBase, INamingContainer, IButtonControl, IPostBackEventHandler
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public ButtonBase()
        {
            // Seeded in the constructor because the CausesValidation getter casts the view-state
            // entry straight to bool and would fail if the key were never set.
            this.CausesValidation = true;
        }

        /// <summary>
        /// Gets the value which tells whether the Control has a server event.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool HasServerEvent
        {
            get
            {
                // A CommandName or CommandArgument alone counts as a server event even with no
                // handler, because RaisePostBackEvent bubbles the command up to the parent in that
                // case.
                return this.IsClickHooked || this.Command != null || !string.IsNullOrEmpty(this.CommandArgument) || !string.IsNullOrEmpty(this.CommandName);
            }
        }

        /// <summary>
        /// The PostBackTrigger property that returns a string that it often used by other 
        /// controls to cause the ButtonBase control to do a server post back.
        /// This happens when the control is used to submit a page edit to the server.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual string PostBackTrigger
        {
            get
            {
                // Stays empty when there is no URL and no server event, so callers get an empty
                // string rather than a script.
                string result = string.Empty;
                ClientScriptManager csm = this.Page.ClientScript;
                PostBackOptions pbo = new PostBackOptions(this);

                ZenteTo.Button typedButton = this as ZenteTo.Button;

                // Validation runs on the client only for the button's own validation group, the
                // same group RaisePostBackEvent validates on the server.
                if (this.CausesValidation)
                {
                    pbo.PerformValidation = true;
                    pbo.ValidationGroup = this.ValidationGroup;
                }

                // NavigateUrl is checked before PostBackUrl, so when both are set NavigateUrl
                // wins.
                if (!string.IsNullOrEmpty(this.NavigateUrl))
                {
                    // NavigateUrl requires DisplayMode is set to Anchor and nothing else.
                    pbo.ClientSubmit = true;

                    // typedButton is dereferenced here without a null check, so a subclass that is
                    // not a ZenteTo.Button and sets NavigateUrl fails at this point rather than
                    // reaching the ArgumentException.
                    if (typedButton.DisplayMode == ZenteTo.Button.MarkupMode.Anchor)
                    {
                        pbo.ActionUrl = this.NavigateUrl;
                        result = csm.GetPostBackEventReference(pbo);
                        // Any trailing semicolons are trimmed and exactly one is put back, so the
                        // reference can be followed by more script; for example "x();;" becomes
                        // "x();".
                        result = result.TrimEnd(new char[] { ';' }) + ";";
                    }
                    else
                    {
                        // Thrown from the property getter, so the error appears wherever
                        // PostBackTrigger is first read, usually while rendering.
                        throw new ArgumentException("The NavigateUrl property may only be set when the DisplayMode property is set to Anchor.");
                    }
                }
                else if (!string.IsNullOrEmpty(this.PostBackUrl))
                {
                    pbo.ClientSubmit = true;
                    pbo.ActionUrl = this.PostBackUrl;
                    result = csm.GetPostBackEventReference(pbo);
                    result = result.TrimEnd(new char[] { ';' }) + ";";
                }
                else if (this.HasServerEvent)
                {
                    // Only the Submit display mode turns off ClientSubmit; other modes keep the
                    // default from PostBackOptions.
                    if (typedButton != null && typedButton.DisplayMode == ZenteTo.Button.MarkupMode.Submit)
                    {
                        // ASP.NET uses should be sysbmit button which defaults a form submit unless the value changes.
                        // Our should be Button control defaults to a postback, not a form submit.
                        pbo.ClientSubmit = false;
                        //// To follow the ASP.NET convention, when this is a submit button, we simply
                        //// use script, in essence we show it to be a Submit button, but server side
                        //// it behaves like a PostBack button.
                    }

                    result = csm.GetPostBackEventReference(pbo);
                    // Guarded here because this branch may receive an empty reference, and
                    // appending a semicolon to it would turn "no script" into ";".
                    if (!string.IsNullOrEmpty(result))
                    {
                        result = result.TrimEnd(new char[] { ';' }) + ";";
                    }
                }

                return result;
            }
        }

        /// <summary>
        /// Gets and sets the OnClientClick property.
        /// </summary>
        public virtual string OnClientClick
        {
            get;
            set;
        }

        /// <summary>
        /// Gets and sets the Text property.
        /// </summary>
        [PersistenceMode(PersistenceMode.InnerDefaultProperty)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public string Text
        {
            get;
            set;
        }

        /// <summary>
        /// Return the tool tip of the widget.
        /// </summary>
        [PersistenceMode(PersistenceMode.InnerDefaultProperty)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public override string ToolTip
        {
            get;
            set;
        }

        /// <summary>
        /// Return the selector of the widget.
        /// </summary>
        public override string Selector
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the CausesValidation property.
        /// </summary>
        public bool CausesValidation
        {
            get
            {
                // The cast throws if the value is missing or was stored as a different type, so
                // the constructor must always run first.
                return (bool)ViewState["CausesValidation"];
            }

            set
            {
                ViewState["CausesValidation"] = value;
            }
        }

        /// <summary>
        /// Gets the CommandArgument property.
        /// </summary>
        public string CommandArgument
        {
            get
            {
                // The string getters below return an empty string in place of null, so callers
                // only need IsNullOrEmpty checks.
                string value = (string)ViewState["CommandArgument"];
                if (value != null)
                {
                    return value;
                }

                return string.Empty;
            }
            
            set
            {
                ViewState["CommandArgument"] = value;
            }
        }

        /// <summary>
        /// Gets the CommandName property.
        /// </summary>
        public string CommandName
        {
            get
            {
                string value = (string)ViewState["CommandName"];
                if (value != null)
                {
                    return value;
                }

                return string.Empty;
            }
            
            set
            {
                ViewState["CommandName"] = value;
            }
        }

        /// <summary>
        /// Gets the PostBackUrl property.
        /// </summary>
        public string PostBackUrl
        {
            get
            {
                string value = (string)ViewState["PostBackUrl"];
                if (value != null)
                {
                    return value;
                }

                return string.Empty;
            }

            set
            {
                ViewState["PostBackUrl"] = value;
            }
        }

        /// <summary>
        /// Gets the NavigateUrl property.
        /// </summary>
        public string NavigateUrl
        {
            get
            {
                string value = (string)ViewState["NavigateUrl"];
                if (value != null)
                {
                    return value;
                }

                return string.Empty;
            }

            set
            {
                ViewState["NavigateUrl"] = value;
            }
        }

        /// <summary>
        /// Gets the ValidationGroup property.
        /// </summary>
        public string ValidationGroup
        {
            get
            {
                string value = (string)ViewState["ValidationGroup"];
                if (value != null)
                {
                    return value;
                }

                return string.Empty;
            }

            set
            {
                ViewState["ValidationGroup"] = value;
            }
        }

        /// <summary>
        /// Gets the value which tells whether the Click event has a handler registered.
        /// </summary>
        protected bool IsClickHooked
        {
            get
            {
                // True only while at least one handler is attached; removing every handler makes
                // the button lose its server event unless a command is set.
                return this.Click != null;
            }
        }

        /// <summary>
        /// Occurs when the control is clicked.
        /// </summary>
        public event EventHandler Click;

        /// <summary>
        /// Occurs when the command is given.
        /// </summary>
        public event CommandEventHandler Command;

        /// <inheritdoc />
        protected override void Render(HtmlTextWriter writer)
        {
            // Throws unless the button sits inside a server-side form, because its postback script
            // needs that form.
            this.Page.VerifyRenderingInServerForm(this);
            base.Render(writer);
        }

        /// <inheritdoc />
        protected override void SetInitializationScript()
        {
        }

        /// <summary>
        /// Used in RaisePostBackEvent, alerts the script manager to run validation controls.
        /// Occurs when the command is given and allows bubbling of other 
        /// controls which have command attributes.  This is for the click event.
        /// </summary>
        /// <param name="eventArgument">Holds the command argument.</param>
        public void RaisePostBackEvent(string eventArgument)
        {
            if (this.CausesValidation)
            {
                // Validation runs before any handler, so handlers can read Page.IsValid; the event
                // is still raised when validation fails.
                this.Page.Validate(this.ValidationGroup);
            }

            if (this.IsClickHooked)
            {
                // Click fires before Command, and both fire when both have handlers.
                this.Click(this, new EventArgs());
            }

            if (this.Command != null)
            {
                // The command is raised directly only when a Command handler exists; in that case
                // it is not bubbled to the parent.
                CommandEventArgs commandArgs = new CommandEventArgs(this.CommandName, this.CommandArgument);

                this.Command(this, commandArgs);
            }
            else
            {
                // With no Command handler, a name or argument makes the command bubble to the
                // parents instead, and with neither nothing is raised.
                if (!string.IsNullOrEmpty(this.CommandArgument) || !string.IsNullOrEmpty(this.CommandName))
                {
                    CommandEventArgs commandArgs = new CommandEventArgs(this.CommandName, this.CommandArgument);

                    // The lowest level in the hierarchy is the only control to recieve a server event
                    // by default.  This is so that sub controls (for instance text) placed with a the control
                    // tags do not also invoke the event.  Bubbling the event allows controls sitting 
                    // in the primary control tags to receive the event.
                    this.RaiseBubbleEvent(this, commandArgs);
                }
            }
        }
    }
}
