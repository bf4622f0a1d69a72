using Jallavik.Cms.ToolBar;
using System;
using System.ComponentModel;
using System.Configuration;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.WebControls.Adapters;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Xml.XPath;
using System.Xml.Xsl;
using System.Web.UI.HtmlControls;
using Jallavik.Cms.Common;
using Jallavik.Cms;
using _wf = Jallavik.Cms.Framework;

namespace Jallavik.Cms.Controls
{
  /// <summary>
  /// Jallavik's Poll UserControl. Displays the specified Poll.
  /// </summary>
  [
  DefaultProperty("DefaultFormID"),
  ToolboxData("<{0}:Poll runat=server></{0}:Poll>"),
  System.Drawing.ToolboxBitmap("Poll.bmp")
  ]
  public class Poll : FormBlock, ICallbackEventHandler
  {
    #region Member Variables

    string m_strHtml = "";
    string _callbackresult = "";

    #endregion

    #region Constructor

    /// <summary>
    /// Initialize a new Jallavik FormBlock instance, setting the default wrap tag to a Div.
    /// </summary>
    public Poll()
    {
      WrapTag = "Div";
    }

    #endregion

    #region Properties.IPoll

    /// <summary>Specifies the ID of the Poll to display.</summary>
    /// <value>The ID of the Poll to display.</value>
    [
    Bindable(true),
    Category("Jallavik"),
    ParenthesizePropertyName(true),
    Editor(typeof(PollUITypeEditor), typeof(System.Drawing.Design.UITypeEditor)),
    DefaultValue(0),
    Description("The ID of the Poll to display."),
    Personalizable,
    WebBrowsable
    ]
    public long PollID
    {
      get
      {
        return DefaultFormID;
      }
      set
      {
        DefaultFormID = value;
      }
    }

    /// <summary>Tell the Poll to enable AJAX especially when the result should be displayed in the poll location.</summary>
    /// <value>Whether to show the results in the poll location without disturbing the surrounding contents.</value>
    [
    Bindable(true),
    Category("Jallavik"),
    DefaultValue(true),
    Browsable(false),
    Description ("Whether the results shown be displayed in the poll location without disturbing the surrounding contents."),
    Obsolete ("No longer supported. It is always true.")
    ]
    public bool EnableAjax
    {
      get { return true; }
      set
      {
      }
    }

    #endregion

    #region Properties.IPollBase

    /// <summary>
    /// Determines if the form is a Poll. This will always return True for Poll objects.
    /// </summary>
    /// <returns>Returns True.</returns>
    protected override bool IsPoll
    {
      get
      {
        return (true);
      }
    }

    /// <summary>
    /// Specifies the default Form ID.
    /// </summary>
    [
    Bindable(false),
    Browsable(false),
    DefaultValue(0),
    ]
    public new long DefaultFormID
    {
      get
      {
        return (base.DefaultFormID);
      }
      set
      {
        base.DefaultFormID = value;
      }
    }

    /// <summary>
    /// The ID of the current form or poll (0 if undefined).
    /// </summary>
    [
    Bindable(false),
    Browsable(false),
    DefaultValue(0),
    ]
    public new long FormID
    {
      get
      {
        return (base.FormID);
      }
    }

    /// <summary>
    /// Indicates the current skin in use by the FormBlock. Always returns 0 for Polls.
    /// </summary>
    [
    Bindable(false),
    Browsable(false),
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden),
    DefaultValue(0)
    ]
    public new int SkinID
    {
      get
      {
        return (0);
      }
    }

    #endregion

    #region Abstracts and Overrides of Jallavik.Cms.Controls.FormBlock

    protected override int ToolBarWebMenuDisplayType(EkWebMenu menu)
    {
      return menu.DisplayType.Poll;
    }

    protected override void BuildOutput()
    {
      base.BuildOutput();
      if (!DesignTime && !string.IsNullOrEmpty(Text))
      {
        if (Text.IndexOf("JallavikEditorsMenuMarker") == -1 && ConfigurationManager.AppSettings["ek_UserMenuType"] == "2")
        {
          Text = WrapPoll(Text, _formdata);
        }
        WrapMe = true;
      }
    }

    /// <summary>
    /// Returns the output unchanged.
    /// </summary>
    /// <param name="Html">The XHTML to output.</param>
    /// <returns>The given XHTML.</returns>
    public override string Wrap(string Html)
    {
      return Html;
    }

    /// <summary>
    /// Builds the toolbar for the current Poll.
    /// </summary>
    /// <param name="Html">Output generated in the XHTML format.</param>
    /// <param name="formData">The data of the current Poll.</param>
    /// <returns>A text string containing the formatted XHTML code.</returns>
    public virtual string WrapPoll(string Html, FormData formData)
    {
      try
      {
        if (!Connection.api.CmsPreview)
        {
          EkWebMenu menuObj = (EkWebMenu)Connection.api.CreateToolbarObj();
          menuObj.MenuContent.Append(Html);
          EkWebMenuObjInfo menuObjInfo = menuObj.ObjectInformation;
          menuObjInfo.ObjectTitle = formData.Title;
          try { menuObjInfo.FolderId = Convert.ToInt64(formData.FolderId); }
          catch { menuObjInfo.FolderId = 0; }
          menuObjInfo.ObjectType = Convert.ToInt32(formData.ContType).ToString();
          menuObjInfo.ObjectId = formData.Id;
          menuObjInfo.ObjectStatus = formData.Status;
          menuObjInfo.ObjectLanguage = formData.LanguageId;
          if (formData.LanguageId == Convert.ToInt32(Connection.api.GetCookieValue("SiteLanguage")))
          {
            menuObjInfo.ObjectLanguage = formData.LanguageId;
          }
          else if (Convert.ToString(formData.LanguageId) != string.Empty)
          {
            menuObjInfo.ObjectLanguage = formData.LanguageId;
          }
          else if (Connection.api.EnableMultilingual == 0)
          {
            menuObjInfo.ObjectLanguage = Connection.api.DefaultContentLanguage;
          }
          menuObj.DisplayType.DisplayType = this.ToolBarWebMenuDisplayType(menuObj);
          return menuObj.Render().ToString();
        }
        else
        {
          return Html;
        }
      }
      catch
      {
        return Html;
      }
    }

    /// <summary>
    /// Check to see if the Poll form or the Poll itself has been submitted during interactive runtime.
    /// </summary>
    /// <returns>True if the Poll (not base Form) has been submitted during interactive runtime, False otherwise.</returns>
    protected override bool CheckForPostback()
    {
      bool bRetVal = false;

      try
      {
        if (RunTime)
        {
          if (this.Page.IsCallback)
          {
            if ((FormPostBackData != null) &&
                ("in" == FormPostBackData[FormStateElementName]))
            {
              bRetVal = true;
            }
          }
          else
          {
            bRetVal = base.CheckForPostback();
          }
        }
      }
      catch
      {
        // ignore exceptions
      }

      return (bRetVal);
    }

    /// <summary>
    /// Includes any necessary styles.
    /// </summary>
    protected override void RegisterClientResources()
    {
      API.Css.RegisterCss(this, API.Css.ManagedStyleSheet.Both);
      API.Css.RegisterCss(this, API.Css.ManagedStyleSheet.ekPollAdmin);

      API.JS.RegisterJSInclude(this, API.JS.ManagedScript.jallavikJS);
      API.JS.RegisterJSInclude(this, API.JS.ManagedScript.jallavikFormJS);

      API.JS.RegisterJSInclude(this, API.JS.ManagedScript.jallavikJsonAjax);
      API.JS.RegisterJSInclude(this, CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");
    }

    /// <summary>
    /// Overrides the parent class.  Initializes the contol state. 
    /// </summary>
    /// <param name="e">Any event argument.</param>
    protected override void OnInit(EventArgs e)
    {
      this.DoInitFill = false;
      base.OnInit(e);
    }

    /// <summary>
    /// Drop in the validation javascript
    /// </summary>
    protected override void AddValidationSubmit()
    {
      StringBuilder sb = new StringBuilder();

      sb.Append("$jallavik(\"#").Append(SmartFormContainingElementName).Append(" :submit, #").Append(SmartFormContainingElementName).AppendLine(" :image\").click(function()");
      sb.AppendLine("{");

      sb.Append("   Jallavik.FormBlock.setState(\"").Append(FormStateElementName).AppendLine("\", \"in\");");

      sb.AppendLine("   if (Jallavik.FormBlock.validate(this.form)) {");

      sb.AppendLine("       var args = IAjax.getArguments();");
      sb.Append("       var context = \"control=").Append(this.ClientID).AppendLine("\";");

      string _callbackref = Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
      
      sb.Append("       ").Append(_callbackref).AppendLine(";");
      
      sb.AppendLine("   }");
      sb.AppendLine("   return false;");

      sb.AppendLine("});");

      API.JS.RegisterJSBlock(this, sb.ToString(), ClientID + "_ValidationSubmit");
    }

    /// <summary>
    /// overwrite from response_control create the java script
    /// </summary>
    protected override void AddInitSmartForm()
    {
      // nothing to do here.
      // suppress base class behaviour
    }

    protected override string CallApiFormBlock(Cms.FormRequestData req)
    {
      string htmlFormBlock = base.CallApiFormBlock(req);

      AddRefreshCallback();

      return (htmlFormBlock);
    }

    protected virtual void AddRefreshCallback()
    {
      System.Text.StringBuilder sb = new StringBuilder();

      sb.Append("$jallavik(\"#").Append(SmartFormContainingElementName).AppendLine(" a.refreshlink\").click(function()");
      sb.AppendLine("{");

      sb.AppendLine("   var args = IAjax.getArguments();");
      sb.Append("   var context = \"control=").Append(this.ClientID).AppendLine("\";");

      string _callbackref = Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);

      sb.Append("   ").Append(_callbackref).AppendLine(";");

      sb.AppendLine("   return false;");

      sb.AppendLine("});");

      API.JS.RegisterJSBlock(this, sb.ToString(), ClientID + "_RefreshLink");
    }

    /// <summary>
    /// Fills this instance, typically by making API calls.
    /// </summary>
    public override void Fill()
    {
      if (Dirty)
      {
        CheckForNullPage();

        _FillCount++;
        if (!DesignTime) // Don't bother when satisfying Item Designer.
        {
          LoadForm(this.FormID);
        }

        this.BuildOutput();
        this.SetClean();
      }
    }

    #endregion

    #region Helpers

    private string DesignTimeDisplay()
    {
      BuildOutput();
      return (Text);
    }

    private void CollectDesignTimeInformation()
    {
      if (0 == m_strHtml.Length)
      {
        m_strHtml = "<div>";
        m_strHtml = m_strHtml + "<p>Present the Poll with ID = " + PollID.ToString() + ".</p>";
        m_strHtml = m_strHtml + "<p>Display in the Language = " + Language.ToString() + ".</p>";
        m_strHtml += "</div>";
      }
    }
    #endregion

    #region ICallbackEventHandler Members

    /// <summary>
    /// Extended to output a json response to the callback
    /// </summary>
    /// <returns></returns>
    public string GetCallbackResult()
    {
      return (_wf.UI.Html.GetCallbackResult(this) + _callbackresult);
    }

    /// <summary>
    /// Recieves all callback requests from the Javascript controller,
    /// reads the posted form data and rebuilds the Poll output.
    /// </summary>
    /// <param name="eventArgs"></param>
    public void RaiseCallbackEvent(string eventArgs)
    {
      this.FormPostBackData = HttpUtility.ParseQueryString(eventArgs);

      try
      {
        // this data is needed prior to calling Fill...
        if ((0 >= this.FormID) &&
            (this.FormPostBackData != null) &&
            !string.IsNullOrEmpty(this.FormPostBackData[FormIdElementName]))
        {
          this.DefaultFormID = Convert.ToInt64(this.FormPostBackData[FormIdElementName]);
        }
      }
      catch
      {
        // ignore exceptions...
      }

      Fill();

      _callbackresult = Text;
    }

    #endregion
  }
}
