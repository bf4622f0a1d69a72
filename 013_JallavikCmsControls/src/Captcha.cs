/*
 * Renders a captcha table with an image, a refresh button, an audio button and a text box, and
 * answers client callbacks that either regenerate the captcha or check the typed word.
 * BuildCaptcha calls InitCaptcha, which stores a new seven-character code in session under
 * EkCaptcha and registers the scripts and the CallbackCaptcha function. As a result, every build
 * replaces the code the user must type. Fill runs BuildOutput only when the control is dirty and
 * CallBackCheck allows it, and RenderContents writes whatever Text holds. RaiseCallbackEvent sets
 * _callbackresult, which ASP.NET then reads through GetCallbackResult.
 */
#region Using
using System;
using System.Web;
using System.ComponentModel;
using System.Text;
using System.Collections.Specialized;
using System.Web.SessionState;
using System.Web.UI.WebControls;
using System.Web.UI;
#endregion

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// A captcha control (Completely Automated Public Turing test to Tell Computers and Humans Apart) to prevent spam via forms.
    /// </summary>
    [
    DefaultProperty("Text"),
    ToolboxData("<{0}:Captcha runat=server></{0}:Captcha>")
    ]
    public class Captcha : EkWebControl, ICallbackEventHandler
    {
        /// <summary>
        ///  Captcha Text
        /// </summary>
        [
        Bindable(true),
        Category("Appearance"),
        DefaultValue(""),
        Localizable(true)
        ]
        public string Text
        {
            get
            {
                // Kept in view state so the built HTML survives postbacks; an unset value reads as
                // empty.
                string s = (string)ViewState["Text"];
                return ((s == null) ? String.Empty : s);
            }
            set
            {
                ViewState["Text"] = value;
            }
        }
        /// <summary>
        /// Holds the callback state for the current request: the typed answer, the parsed
        /// arguments, the reply string and whether a build happens inside a refresh callback.
        /// </summary>
        private string EkCaptchaValue = "";
        NameValueCollection PostBackData;
        private string _callbackresult = "";
        private bool isACallBack = false;
        private bool _Hide = false;
        /// <summary>
        /// Gets or sets the string property with the specified name.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(false)]
        [Description("Alias for the 'Visible' property. Visible is set to mirror this value. This property is used to hide output, whereas Visible does not hide output in design time.")]
        public bool Hide
        {
            get
            {
                return _Hide;
            }
            set
            {
                // Only a change updates Visible to the opposite value and marks the control dirty.
                if (_Hide != value)
                {
                    _Hide = value;
                    Visible = !(value);
                    SetDirty();
                }
                return;
            }
        }//get/set Hide
        #region OnInit

        /// <summary>
        /// Adds output to prime the viewstate of the control
        /// </summary>
        /// <param name="e"></param>
        protected override void OnInit(EventArgs e)
        {
            // Skipped at design time and during callbacks; RegisterClientScript also does nothing
            // when hidden.
            if ((RunTime) && (!Page.IsCallback))
                RegisterClientScript();
            base.OnInit(e);
        }
        #endregion
        #region Fill
        /// <summary>
        /// Populates the control with output
        /// </summary>
        public override void Fill()
        {
            // Check base first - we may not have to do anything
            if ((Dirty) && (CallBackCheck()))
            {
                // BuildOutput writes Text directly, so SetClean keeps it until something marks the
                // control dirty again.
                BuildOutput();   
                SetClean();
            }
        }
        #endregion
        #region RenderContents

        /// <summary>
        /// RenderContents writes the output to the end of the control tag
        /// </summary>
        /// <param name="output"></param>
        protected override void RenderContents(HtmlTextWriter output)
        {
            if (!(Hide))
            {
                // At design time an empty Text is replaced with a plain label; at run time an
                // empty Text writes nothing visible.
                if (Text.Trim() == String.Empty)
                {
                    if (DesignTime == true)
                    {
                        Text = "Captcha";
                    }
                }
                output.Write(Text);
            }
        }
        #endregion
        #region
        /// <summary>
        /// Assembles the output.
        /// </summary>
        protected override void BuildOutput()
        {
            // BuildCaptcha's return value is not needed here because it assigns Text itself.
            if (DesignTime == true)
            {
                Text = DesignTimeParse("Captcha");
            }
            else
            {
                BuildCaptcha();
            }
        }//BuildOutput
        #endregion

        #region Helper Methods

        private string BuildCaptcha()
        {
            // Each build creates a new session code, so an earlier image and answer no longer
            // match.
            InitCaptcha();

            StringBuilder sbCaptchaImage = new StringBuilder();
            sbCaptchaImage.Append("<table style=\"background-color: #E7F0F7\">").Append(Environment.NewLine);

            sbCaptchaImage.Append("    <tr>").Append(Environment.NewLine);
            sbCaptchaImage.Append("        <td></td>").Append(Environment.NewLine);
            // A fresh Guid in the r argument makes every image URL distinct.
            sbCaptchaImage.Append("        <td> <img width=\"200\" height=\"45\" src=\"" + Connection.api.AppPath + "captchaImage.aspx?r=" + Guid.NewGuid().ToString() + "\" />  </td>").Append(Environment.NewLine);
            sbCaptchaImage.Append("        <td >").Append(Environment.NewLine);
            sbCaptchaImage.Append("           <span id=\"ekCaptchaRef\">").Append(Environment.NewLine);
            // The refresh button sends pagerequest=refresh with this ClientID as the context, and
            // return false keeps the image input from submitting the form.
            sbCaptchaImage.Append("              <input style=\"margin:0.25em 0;\"  onclick=\"CallbackCaptcha(Jallavik.Captcha.GetArguements(),'pagerequest=refresh&control=" + ClientID + "');return false;\" type=\"image\" src=\"" + Connection.api.AppPath + "images/application/refresh.png\" name=\"__subCaptchaRef\" border=\"0\" />").Append(Environment.NewLine);
            sbCaptchaImage.Append("              <br />").Append(Environment.NewLine);
            sbCaptchaImage.Append("              <input style=\"margin:0 0 0.25em 0;\"  type=\"image\" onclick=\"return false;\"  id=\"__playAudioBtn\"  src=\"" + Connection.api.AppPath + "Images/ui/icons/FileTypes/audio.png\" name=\"__playAudioBtn\" border=\"0\" />").Append(Environment.NewLine);
            sbCaptchaImage.Append("           </span>").Append(Environment.NewLine);
            sbCaptchaImage.Append("        </td>").Append(Environment.NewLine);
            sbCaptchaImage.Append("     </tr>").Append(Environment.NewLine);

            sbCaptchaImage.Append("     <tr>").Append(Environment.NewLine);
            sbCaptchaImage.Append("        <td><label class=\"enterWord\">" + Connection.api.EkMsgRef.GetMessage("msg enter word") + "</label></td>").Append(Environment.NewLine);
            // The name __ekActivateCaptcha is the key RaiseCallbackEvent looks for in the callback
            // arguments.
            sbCaptchaImage.Append("        <td><span id=\"ekCaptcha\"><input type=\"text\" name=\"__ekActivateCaptcha\" style=\"width: 195px;\" id=\"__ekActivateCaptcha\" value=\"\" /></span></td>").Append(Environment.NewLine);
            sbCaptchaImage.Append("     </tr>").Append(Environment.NewLine);
            sbCaptchaImage.Append("</table>").Append(Environment.NewLine);
            Text = sbCaptchaImage.ToString();
            return Text;
        }
        


        /// <summary>
        /// Registers only the base Jallavik script; the captcha and sound scripts are added by
        /// RegisterScripts during a build.
        /// </summary>
        private void RegisterClientScript()
        {
            if (!Hide)
            {
                Jallavik.Cms.API.JS.RegisterJS(this, API.JS.ManagedScript.JallavikJS);
        }
        }

        private void InitCaptcha()
        {
            RegisterScripts();
            // Hybrid code type with length 7; the value replaces any earlier code for this
            // session.
            Page.Session["EkCaptcha"] = EkCaptcha.GenerateRandomCode(Jallavik.Cms.Common.EkEnumeration.CaptchaType.Hybrid, 7);
            // Client call into the page callback, with Jallavik.Captcha.OnCaptchaCallBack on
            // success, Jallavik.Captcha.DisplayError on error, and useAsync set to false.
            string cbReference = Page.ClientScript.GetCallbackEventReference(this, "args", "Jallavik.Captcha.OnCaptchaCallBack", "context", "Jallavik.Captcha.DisplayError",false);

            StringBuilder sbJsCaptcha = new StringBuilder();

            sbJsCaptcha.Append("     function CallbackCaptcha(args,context){" + Environment.NewLine);
            // The generated JavaScript escapes backslashes and single quotes in the context and
            // joins it to the arguments with &; e.g. context pagerequest=refresh&control=c1 and
            // args x=1 give pagerequest=refresh&control=c1&x=1.
            sbJsCaptcha.Append("          args=context.replace(/\\\\/g, \"\\\\\\\\\").replace(/'/g, \"\\\\'\")+\"&\"+args;" + Environment.NewLine);
            sbJsCaptcha.Append(cbReference + ";" + Environment.NewLine);
            sbJsCaptcha.Append("     }" + Environment.NewLine);

            // Registered under the fixed key JallavikCallBackJS; ScriptManager keeps only the
            // first block registered with a given type and key.
            ScriptManager.RegisterClientScriptBlock(this, this.GetType(), "JallavikCallBackJS", sbJsCaptcha.ToString(), true);

        }

        private void RegisterScripts()
        {
            // JS files are needed
            Jallavik.Cms.API.JS.RegisterJS(this, API.JS.ManagedScript.JallavikJS);
            Jallavik.Cms.API.JS.RegisterJSInclude(this, Connection.api.AppPath + "soundmanager/js/soundmanager2.js", "JallavikSoundScript");
            Jallavik.Cms.API.JS.RegisterJSInclude(this, Connection.api.ApplicationPath + "java/Jallavik.Captcha.js", "JallavikAjaxScript");
            
            // launch captcha functionality.
            ScriptManager.RegisterStartupScript(this, this.GetType(), "JallavikCaptchaVariables", "Jallavik.Captcha.ApplicationPath=\"" + Connection.api.ApplicationPath + "\"; Jallavik.Captcha.clientID=\"" + ClientID + "\"; ", true);

            // During a refresh callback the sound manager is reinitialized rather than
            // initialized, each under its own key.
            if (isACallBack == true)
            {
                ScriptManager.RegisterStartupScript(this, this.GetType(), "JallavikCaptchaSoundJS", "Jallavik.Captcha.ReInitSM();", true);
            }
            else
            {
                ScriptManager.RegisterStartupScript(this, this.GetType(), "JallavikCaptchaSoundReInitJS", "Jallavik.Captcha.InitSoundManager();", true);
            }
            // The client submit validator is registered on every build.
            ScriptManager.RegisterStartupScript(this, this.GetType(), "JallavikFormSubmitValidatorJS", "Jallavik.Captcha.SubmitValidator();", true);
        }

        #endregion

        #region ICallbackEventHandler Members

        /// <summary>
        /// Returns the value set by the last RaiseCallbackEvent, or empty if none ran.
        /// </summary>
        public string GetCallbackResult()
        {
            return _callbackresult;
        }

        public void RaiseCallbackEvent(string eventArgs)
        {
            try
            {
                PostBackData = new NameValueCollection();
                // Parses the callback string as query-string pairs, e.g.
                // pagerequest=refresh&control=c1&__ekActivateCaptcha=abc.
                PostBackData = HttpUtility.ParseQueryString(eventArgs);
                string pagerequest = PostBackData["pagerequest"];

                if (pagerequest == "refresh")
                {
                    isACallBack = true;
                    // Refresh builds new captcha HTML, including a new session code, and returns
                    // it as the callback result.
                    _callbackresult = BuildCaptcha();
                }
                else if (PostBackData["__ekActivateCaptcha"] != null)
                {
                    EkCaptchaValue = HttpUtility.UrlDecode(PostBackData["__ekActivateCaptcha"].ToString());

                    // The comparison is an exact, case-sensitive match against the session code; a
                    // missing session entry throws and ends in the catch below.
                    if (Page.Session["EkCaptcha"].ToString() != this.EkCaptchaValue)
                    {
                        _callbackresult = "false";
                    }
                    else
                    {
                        _callbackresult = "true";
                    }
                }
            }
            catch
            {
                // Any failure gives an empty result, which the client receives as neither true nor
                // false.
                _callbackresult = "";
            }
        }

        #endregion
    }
}
