/*
 * Renders a login form fetched through Connection.GetLogin and can also sign a user in directly
 * from credentials set in code. RenderContents drives the work: it calls Fill, which does nothing
 * if RedirectFromLoginPage returns true, and otherwise rebuilds the output through BuildOutput
 * only while the control is Dirty and CallBackCheck passes, then marks it clean. BuildOutput
 * fetches markup only into a blank Text, passing along the five designer properties. If Text was
 * blank before rendering, it is blanked again afterwards, so each render fetches fresh markup.
 * UserName and Password must both be set before LogUserIn is called.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

using Jallavik.Cms.API;
using Jallavik.Cms.Content;
using Jallavik.Cms.Common;
using Jallavik.Cms;
using Jallavik.Cms.Framework.Search;

namespace Jallavik.Cms.Controls
{
    ///<summary>
    ///To process Login request.
    ///</summary>
    public class Login : EkWebControl
    {
        public Login()
        {
        }
        #region Events

        #endregion

        #region Methods

        #endregion

        #region private meaures

        private string _UserName;
        private string _Password;
        /// <summary>
        /// Defaults to false, so auto-added users are not forced to Members unless the page opts
        /// in.
        /// </summary>
        private bool _OnlyAllowMemberLogin = false;
        private bool _suppressLoginHelp;
        private bool _autologin;
        private bool _promptLogout = true;
        /// <summary>
        /// Starts at None, and the AutoAddType setter passes it through unchanged. Only
        /// OnlyAllowMemberLogin changes it indirectly.
        /// </summary>
        private Jallavik.Cms.Common.EkEnumeration.AutoAddUserTypes _autoaddtype = Jallavik.Cms.Common.EkEnumeration.AutoAddUserTypes.None;
        #endregion

        #region Properties

        #region Usuals
        [Bindable(false),
         Category("Jallavik"),
         Description("Set this property to True if you only allow membership users."),
             DefaultValue(false)]
        public bool OnlyAllowMemberLogin
        {
            get
            {
                return this._OnlyAllowMemberLogin;
            }

            set
            {
                // Setting true forces AutoAddType to Members, but setting false leaves AutoAddType
                // as it was. An AutoAddType assigned after this property therefore overrides the
                // forced value.
                if (value)
                {
                    AutoAddType = Jallavik.Cms.Common.EkEnumeration.AutoAddUserTypes.Members;
                }
                this._OnlyAllowMemberLogin = value;
            }
        }

        [Bindable(false),
         Category("Jallavik"),
         Description("Set this property to define auto-added Active Directory users as Members or Authors."),
         DefaultValue(Jallavik.Cms.Common.EkEnumeration.AutoAddUserTypes.None)]
        public Jallavik.Cms.Common.EkEnumeration.AutoAddUserTypes AutoAddType
        {
            get { return this._autoaddtype; }

            set { this._autoaddtype = value; }
        }

        [Bindable(false),
         Category("Jallavik"),
         Description("Set this property to True if you don't want to show the Help button."),
             DefaultValue(false)]
        public bool SuppressHelpButton
        {
            get
            {
                return this._suppressLoginHelp;
            }
            set
            {
                // Only a real change marks the control dirty and refills it, so assigning the
                // current value again does not trigger a rebuild. The other properties here change
                // their fields without calling SetDirty.
                if (this._suppressLoginHelp != value)
                {
                    this.SetDirty();
                    this._suppressLoginHelp = value;
                    this.DesignTimeFill();
                }
            }
        }

        [Bindable(false),
        Category("Jallavik"),
        Description("Set this property to True if you want to use Auto Login with Active Directory."),
            DefaultValue(false)]
        public bool AutoLogin
        {
            get { return this._autologin; }
            set { this._autologin = value; }
        }

        [Bindable(false),
        Category("Jallavik"),
        Description("Set this property to False if you do not want to prompt users to verify logout."),
            DefaultValue(true)]
        public bool PromptLogout
        {
            get { return this._promptLogout; }
            set { this._promptLogout = value; }
        }

        #endregion
        #endregion

        #region Base Control

        #region Fill

        public override void Fill()
        {
            // When RedirectFromLoginPage returns true, nothing is built and Text keeps whatever it
            // held.
            if (this.RedirectFromLoginPage())
            {
                return;
            }

            if (this.Dirty == true)
            {
                // filling the control
                if (this.CallBackCheck())
                {
                    // _FillCount counts only the builds that actually ran, not every call to Fill.
                    this._FillCount = this._FillCount + 1;
                    this.BuildOutput(); // Output content and then clean the control.
                    this.SetClean(); // Set the control as clean
                }
            }
        }
        #endregion

        #region RenderContents
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                // Records whether Text was blank before Fill. BuildOutput only fetches into blank
                // Text, so clearing it after writing makes the next render fetch again instead of
                // reusing stale markup.
                bool returnBlank = false;
                if (this.Text.Trim() == string.Empty)
                {
                    returnBlank = true;
                }

                this.Fill();
                // When Hide is set, the fetched markup is not written, and a design-time
                // placeholder is written in its place.
                if (!this.Hide)
                    writer.Write(this.Wrap(this.Text));
                else
                    writer.Write(DesignTimeParse("Login Button")); // hide
                if (returnBlank) { this.ClearText(); }

                base.RenderContents(writer);
            }
            catch (System.Exception ex)
            {
                // The error notice and the exception text are written to the page only at design
                // time.
                if (this.DesignTime)
                {
                    writer.Write(this.ErrorNotice);
                    writer.Write(ex.ToString() );
                }
            }
        }
        #endregion

        #region BuildOutput
        protected override void BuildOutput ()
        {
            // A Text already set by the page is output as is, and no fetch happens.
            if (this.Text.Trim() == string.Empty)
            {
                // make no changes it's output in the form.
                try
                {
                    string temp;
                    temp = this.Connection.GetLogin(
                        this.LanguageID, 
                        this.OnlyAllowMemberLogin, 
                        this.SuppressHelpButton, 
                        this.AutoLogin, 
                        this.PromptLogout, 
                        this.AutoAddType);
                    // A blank or whitespace-only result from GetLogin falls back to the same
                    // placeholder used when nothing is available.
                    if (temp.Trim() != string.Empty)
                    {
                        this.Text = temp;
                    }
                    else
                    {
                        this.Text = this.DesignTimeParse ("Login Button");
                    }
                }
                catch (WsDneException)
                {
                    // Each failure still leaves a placeholder in Text, so RenderContents has
                    // something to write. Only the general case below also keeps the exception
                    // text in _Error.
                    this.Text = this.DesignTimeParse("Login Button - WebService Not Found");
                }
                catch (System.NullReferenceException)
                {
                    this.Text  = this.DesignTimeParse ("Login Button");
                }
                catch (System.Exception ex)
                {
                    this.Text = this.DesignTimeParse("Login Button - Error");
                    this._Error = ex.ToString();
                }
            }
        }
        /// <summary>
        /// Just forwards to the base property. Blank versus non-blank Text is what decides whether
        /// BuildOutput fetches.
        /// </summary>
        public override string Text
        {
            get
            {
                return base.Text;
            }
            set
            {
                base.Text = value;
            }
        }
        #endregion
        #endregion

        #region Properties
        /// <summary>
        /// Write-only, so the stored value is read only by LogUserIn.
        /// </summary>
        public string Password
        {
            set
            {
                if (value != this._Password)
                {
                    this._Password = value;
                }
            }
        }
        public string UserName
        {
            set
            {
                if (value != this._UserName)
                {
                    this._UserName = value;
                }
            }
        }
        #endregion

        /// <summary>
        /// Returns true only when both credentials are non-empty and IsLoggedIn reports true after
        /// CmsLogin. The result of CmsLogin itself is not used, and its third argument is always
        /// empty.
        /// </summary>
        public bool LogUserIn ()
        {
            if (!string.IsNullOrEmpty(this._UserName) && !string.IsNullOrEmpty(this._Password))
            {
                this.Connection.CmsLogin(this._UserName, this._Password, "");
                if (this.IsLoggedIn)
                {
                    return true;
                }
                
            }
            return false;
        }
    }
}
