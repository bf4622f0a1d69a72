/*
 * Builds the HTML and client script that wire an HTML editor instance into a CMS page: global path
 * variables, popup and toolbar handlers, hidden form fields for the content record, and an
 * optional encode-on-save step. HtmlEditToolbarLvlTypeConverter offers a fixed list of toolbar
 * level names, and HtmlEditDisplay does the rendering. The HtmlEditDisplay constructor fixes all
 * state, and each render method returns a string without changing it. BeginJavaScript opens an
 * inline script block that it leaves open; BaseJavaScript, SelectedJavaScript and an inline
 * EncodeOnSaveJavaScript belong inside it, and EndJavaScript closes it. The script and field names
 * are derived from the editor name, so the handlers registered in BaseJavaScript line up with the
 * functions SelectedJavaScript defines and with the fields RenderCMSFields writes.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.ComponentModel;
    using System.Net;
    using System.Text;

    /// <summary>
    /// The HtmlEditToolbarLvlTypeConverter class supplies the toolbar levels that can be
    /// chosen for the html editor.
    /// </summary>
    internal class HtmlEditToolbarLvlTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// GetStandardValues method implements the Standard Values TypeConverter.
        /// It returns a collection of StandardValues supported by the object.
        /// </summary>
        /// <param name="context">An ITypeDescriptorContext object that provides a format context.</param>
        /// <returns>This method returns a collection of the type StandardValuesCollection.
        /// </returns>
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // The six level names come back in this order as plain strings; any name outside this
            // list is not offered as a standard value.
            return new TypeConverter.StandardValuesCollection(new string[] { "None", "Reduced", "Default", "Calendar", "FormDesign", "Custom" });
        }
    }

    /// <summary>
    /// HtmlEditDisplay
    /// </summary>    
    internal class HtmlEditDisplay
    {
        #region members

        // Function names
        protected const string m_strFnEnableCMSCommands = "EnableCMSCommands";
        /// <summary>
        /// Suffixes for generated script function names; MakeFunctionNameFromId turns them into
        /// "Ek" + editor name + "_" + suffix, so an editor named Body gets EkBody_initNotLoggedIn
        /// and each editor name yields its own set of functions.
        /// </summary>
        protected const string m_strFnInitNotLoggedIn = "initNotLoggedIn";
        protected const string m_strFnInitGenericFunc = "initGenericFunc";
        protected const string m_strFnDisableGenCMSButtons = "DisableGenCMSButtons";
        protected const string m_strFnEnableGenericCommands = "EnableGenericCommands";
        protected const string m_strFnInitTBResetCMSCommands = "inittbresetcmscommands";
        protected const string m_strFnEncodeOnSave = "EncodeOnSave";
        /// <summary>
        /// Per-instance settings, written once by the constructor and only read by the render
        /// methods afterwards.
        /// </summary>
        protected string m_strEditorName = "";
        protected string m_strEditorPath = "";
        protected string m_strServerVal = "";
        protected string m_strBaseURL = "";
        protected string m_strWorkareaPath = "";
        protected string m_strContentPath = "";
        protected string m_strEditorReadyCall = "";
        protected long m_iFolderID = 0;
        protected long m_iContentID = 0;
        protected bool m_bEnableUpload = false;
        protected string m_strToolbarReset = "";
        protected bool m_bShowCMSToolbar = false;
        protected bool m_bIsLoggedIn = false;
        protected bool m_bIncInfoOnContent = false;
        protected bool m_bSafeEncode = false;
        protected int m_iLanguageID = -1;
        protected string m_strContentType = "";

        // form field names
        public const string FldNmContentInfo = "ContentInfo";
        /// <summary>
        /// Suffixes for the hidden and visible inputs in RenderCMSFields; the client script reaches
        /// them by the same editor-name-prefixed names, e.g. Body_Action.
        /// </summary>
        public const string FldNmAction = "Action";
        public const string FldNmContentID = "ContentID";
        public const string FldNmContentTitle = "ContentTitle";
        public const string FldNmContentType = "ContentType";
        public const string FldNmSafeEncode = "SafeEncode";
        public const string FldNmLanguage = "Language";
        public const string FldNmStopEnter = "StopEnter";

        #endregion        

        /// <summary>
        /// Static form of the field-name rule for callers that have no instance: both parts are
        /// trimmed and joined with an underscore, so (" Body ", "Action") gives "Body_Action".
        /// </summary>
        public static string MakeFieldNameFromId(string strBaseId, string strSuffix)
        {
            return (strBaseId.Trim() + "_" + strSuffix.Trim());
        }

        /// <summary>
        /// Every string argument except strContentType is trimmed, so those arguments must not be
        /// null or Trim throws; strContentType is stored exactly as given.
        /// </summary>
        public HtmlEditDisplay(string strEditorName, string strEditorPath, string strServerVal, string strBaseURL, string strWorkareaPath, string strContentPath, string strEditorReadyCall, 
                                long iFolderID, long iContentID, bool bEnableUpload, string strToolbarReset, bool bShowCMSToolbar, bool bIsLoggedIn, 
                                bool bIncInfoOnContent, bool bSafeEncode, int iLanguageID, string strContentType)
        {
            m_strEditorName = strEditorName.Trim();
            m_strEditorPath = strEditorPath.Trim();
            m_strServerVal = strServerVal.Trim();
            m_strBaseURL = strBaseURL.Trim();
            m_strWorkareaPath = strWorkareaPath.Trim();
            m_strContentPath = strContentPath.Trim();
            m_strEditorReadyCall = strEditorReadyCall.Trim();
            m_iFolderID = iFolderID;
            m_iContentID = iContentID;
            m_bEnableUpload = bEnableUpload;
            m_strToolbarReset = strToolbarReset.Trim();
            m_bShowCMSToolbar = bShowCMSToolbar;
            m_bIsLoggedIn = bIsLoggedIn;
            m_bIncInfoOnContent = bIncInfoOnContent;
            m_bSafeEncode = bSafeEncode;
            m_iLanguageID = iLanguageID;
            m_strContentType = strContentType;
        }

        /// <summary>
        /// Emits a self-contained script block, so it can be placed anywhere on the page
        /// independently of the Begin/End pair.
        /// </summary>
        public string RenderGlobalVariables()
        {
            StringBuilder strHtml = new StringBuilder();

            strHtml.Append("<script type=\"text/javascript\" language=\"javascript\">\r");
            strHtml.Append("var eWebEditProPath = \"" + m_strEditorPath + "\";\r");
            // The second name is set from the first, so both names resolve to the same editor
            // path.
            strHtml.Append("var WebImageFXPath = eWebEditProPath;\r"); // backwards compatiblity
            strHtml.Append("var LicenseKeys = \"" + m_strServerVal + "\";\r");
            strHtml.Append("var WifxLicenseKeys = LicenseKeys;\r"); // backwards compatiblity
            strHtml.Append("</script>\r");
            return (strHtml.ToString());
        }

        /// <summary>
        /// Uses the iContentId and iLanguageID arguments rather than the stored fields, so the
        /// popup URLs may refer to a different item than the rest of the output.
        /// </summary>
        public string BeginJavaScript(long iContentId, int iLanguageID)
        {
            StringBuilder strHtml = new StringBuilder();

            // The shared client script is loaded from the workarea before the inline block, so the
            // inline code that follows can call the functions it defines.
            strHtml.Append("<script type=\"text/javascript\" language=\"JavaScript\" src=\"");
            strHtml.Append(CatPath(m_strWorkareaPath, "java/cmsedit.js", false));
            strHtml.Append("\"></script>\r");

            // The inline script block opened here is deliberately left unclosed; EndJavaScript
            // writes the matching close.
            strHtml.Append("<script type=\"text/javascript\" language=\"javascript\">\r//<!--\r");
            strHtml.Append("var AutoNav = \"\";\r");
            strHtml.Append("var ewebchildwin;\r");
            // These globals are assigned without var; with content 42 and language 1033 the first
            // becomes commentpopup.aspx?ref_type=C&id=42&LangType=1033.
            strHtml.Append("CommentPopUpPage=\"commentpopup.aspx?ref_type=C&id=");
            strHtml.Append(iContentId.ToString());
            strHtml.Append("&LangType=");
            strHtml.Append(iLanguageID.ToString());
            strHtml.Append("\"\r");
            strHtml.Append("ValidationPopUpPage=\"validation_main.aspx?editor_name=content_html&id=");
            strHtml.Append(iContentId.ToString());
            strHtml.Append("&LangType=");
            strHtml.Append(iLanguageID.ToString());
            strHtml.Append("\"\r");

            return (strHtml.ToString());
        }

        /// <summary>
        /// Registers editor event handlers by script text that names functions, so the names used
        /// here must match those SelectedJavaScript defines under the same flags.
        /// </summary>
        public string BaseJavaScript(string strTranslationFile, bool bShowCMSToolbar)
        {
            StringBuilder strHtml = new StringBuilder();

            strHtml.Append("eWebEditPro.actionOnUnload = EWEP_ONUNLOAD_NOSAVE;\r");
            // Locale and base URL lines are emitted only for non-empty values, so the editor keeps
            // its own defaults otherwise.
            if (strTranslationFile.Length > 0)
            {
                strHtml.Append("eWebEditPro.parameters.locale = \"" + strTranslationFile + "\";\r");
            }
            if (m_strBaseURL.Length > 0)
            {
                strHtml.Append("eWebEditPro.parameters.baseURL = \"" + m_strBaseURL + "\";\r");
            }

            strHtml.Append("editorEstimateContentSize = \"body\";\r");

            // With no custom ready call, only logged-in users get an onready handler; a custom
            // call is registered whatever the login state.
            if (m_strEditorReadyCall.Length == 0)
            {
                if (m_bIsLoggedIn == true)
                {
                    // With workarea /workarea, folder 12 and content path /c this produces
                    // editorOnReady(eWebEditPro.event.srcName, '/workarea/mediamanager.aspx',
                    // '/workarea/autoupload.aspx', '12', '/c').
                    strHtml.Append("eWebEditPro.addEventHandler(\"onready\", \"editorOnReady(eWebEditPro.event.srcName, '" + CatPath(m_strWorkareaPath, "mediamanager.aspx", false) + "', '" + CatPath(m_strWorkareaPath, "autoupload.aspx", false) + "', '" + m_iFolderID.ToString() + "', '" + m_strContentPath + "')\");\r");
                }
            }
            else
            {
                strHtml.Append("eWebEditPro.addEventHandler(\"onready\", \"" + m_strEditorReadyCall + "(eWebEditPro.event.srcName, '" + CatPath(m_strWorkareaPath, "mediamanager.aspx", false) + "', '" + CatPath(m_strWorkareaPath, "autoupload.aspx", false) + "', '" + m_iFolderID.ToString() + "', '" + m_strContentPath + "')\");\r");
            }

            // Guest branch: the choice between the three reset handlers uses the bShowCMSToolbar
            // argument, while the later CMS reset handler and SelectedJavaScript use the stored
            // field.
            if (m_bIsLoggedIn == false)
            {
                if (bShowCMSToolbar == true)
                {
                    // A non-zero content ID selects the handler that disables the publish
                    // commands; zero selects the generic one that hides commands instead.
                    if (m_iContentID != 0)
                    {
                        strHtml.Append("eWebEditPro.addEventHandler(\"ontoolbarreset\", \"" + MakeFunctionNameFromId(m_strFnInitNotLoggedIn) + "(eWebEditPro.event.srcName, '");
                    }
                    else
                    {
                        strHtml.Append("eWebEditPro.addEventHandler(\"ontoolbarreset\", \"" + MakeFunctionNameFromId(m_strFnInitGenericFunc) + "(eWebEditPro.event.srcName, '");
                    }
                }
                else
                {
                    strHtml.Append("eWebEditPro.addEventHandler(\"ontoolbarreset\", \"" + MakeFunctionNameFromId(m_strFnDisableGenCMSButtons) + "(eWebEditPro.event.srcName, '");
                }
                // Closes each guest handler call, so the two URL arguments arrive as empty
                // strings: name(eWebEditPro.event.srcName, '', '').
                strHtml.Append("', '')\");\r");
            }
            else
            {
                // Logged-in users without upload rights get the disable-upload reset; with upload
                // rights the plain toolbar reset is used.
                if (m_bEnableUpload == false)
                {
                    strHtml.Append("eWebEditPro.addEventHandler(\"ontoolbarreset\", \"initDisableUpload(eWebEditPro.event.srcName, '");
                    strHtml.Append(CatPath(m_strWorkareaPath, "mediamanager.aspx", false));
                    strHtml.Append("', 'autoupload.aspx')\");\r");
                }
                else
                {
                    strHtml.Append("eWebEditPro.addEventHandler(\"ontoolbarreset\", \"editorToolbarReset(eWebEditPro.event.srcName)\");\r");
                }
            }

            // A caller-supplied reset function is added as a further ontoolbarreset handler; it
            // receives only the source editor name.
            if (m_strToolbarReset.Length > 0)
            {
                strHtml.Append("eWebEditPro.addEventHandler(\"ontoolbarreset\", \"" + m_strToolbarReset + "(eWebEditPro.event.srcName)\");\r");
            }
            if (m_bShowCMSToolbar == true)
            {
                strHtml.Append("eWebEditPro.addEventHandler(\"ontoolbarreset\", \"" + MakeFunctionNameFromId(m_strFnInitTBResetCMSCommands) + "(eWebEditPro.event.srcName)\");\r");
            }
            // The Enter-blocking function is emitted only when the title field is rendered,
            // matching the condition in RenderCMSFields that references it.
            if (m_bIncInfoOnContent == true)
            {
                AppendEnterStop(strHtml);
            }
            strHtml.Append("\r");
            return (strHtml.ToString());
        }

        /// <summary>
        /// iSysDefaultLangID only feeds the translation popup URL; everything else comes from the
        /// constructor state.
        /// </summary>
        public string SelectedJavaScript(int iSysDefaultLangID)
        {
            StringBuilder strHtml = new StringBuilder();

            //Javascript for disabled menu's while it is in guest mode.
            if (m_bIsLoggedIn == false)
            {
                // Defined only for guests, which is also the only case where BaseJavaScript
                // registers this name or the init functions that call it.
                strHtml.Append("function " + MakeFunctionNameFromId(m_strFnDisableGenCMSButtons) + "(sEditorName, strURL, strAutoURL)\r");
                strHtml.Append("{\r");
                // The check restricts the changes to this editor, since the handler receives the
                // name of whichever editor raised the event.
                strHtml.Append("    if(sEditorName == \"" + m_strEditorName + "\")");
                strHtml.Append("    {\r");
                strHtml.Append("        initDisableUpload(sEditorName, strURL, strAutoURL);\r");
                strHtml.Append("        var objInstance = eWebEditPro.instances[sEditorName];\r");
                strHtml.Append("        if (objInstance)\r");
                strHtml.Append("        {\r");
                strHtml.Append("            var objToolbars = objInstance.editor.Toolbars();\r");
                strHtml.Append("            if (objToolbars)\r");
                strHtml.Append("            {\r");
                strHtml.Append("                objToolbars.CommandItem(\"cmdlibrary\").Enable(false);\r");
                strHtml.Append("                objToolbars.CommandItem(\"jscmstranslate\").Enable(false);\r");
                strHtml.Append("                objToolbars.CommandItem(\"jscmscomment\").Enable(false);\r");
                strHtml.Append("            }\r");
                strHtml.Append("        }\r");
                strHtml.Append("    }\r");
                strHtml.Append("}\r");
            }

            if (m_bShowCMSToolbar == true)
            {
                // Each CMS toolbar command writes its action name into the hidden Action field and
                // then queues a form submit; the server reads that field to know which action was
                // chosen.
                strHtml.Append("eWebEditProExecCommandHandlers[\"cmspublish\"] = function(sEditorName, strCmdName, strTextData, lData) \r");
                strHtml.Append("{ \r");
                strHtml.Append("\tSetEkCMSPostElementValue(sEditorName + \"_Action\", \"Publish\");\r");
                strHtml.Append("    SubmitContent(sEditorName);\r");
                strHtml.Append("} \r");
                strHtml.Append("eWebEditProExecCommandHandlers[\"cmscheckin\"] = function(sEditorName, strCmdName, strTextData, lData) \r");
                strHtml.Append("{ \r");
                strHtml.Append("    SetEkCMSPostElementValue(sEditorName + \"_Action\", \"CheckIn\");\r");
                strHtml.Append("    SubmitContent(sEditorName);\r");
                strHtml.Append("} \r");
                strHtml.Append("eWebEditProExecCommandHandlers[\"cmssave\"] = function(sEditorName, strCmdName, strTextData, lData) \r");
                strHtml.Append("{ \r");
                strHtml.Append("\tSetEkCMSPostElementValue(sEditorName + \"_Action\", \"Save\");\r");
                strHtml.Append("    SubmitContent(sEditorName);\r");
                strHtml.Append("} \r");
                strHtml.Append("eWebEditProExecCommandHandlers[\"cmsundocheckout\"] = function(sEditorName, strCmdName, strTextData, lData) \r");
                strHtml.Append("{ \r");
                strHtml.Append("\tSetEkCMSPostElementValue(sEditorName + \"_Action\", \"UndoCheckout\");\r");
                strHtml.Append("    SubmitContent(sEditorName);\r");
                strHtml.Append("}\r");

                // Looks the element up by id; if RenderCMSFields did not emit the Action field,
                // the call does nothing.
                strHtml.Append("function SetEkCMSPostElementValue(sElemName, sValue)\r");
                strHtml.Append("{\r");
                strHtml.Append("\tvar objElem = window.document.getElementById(sElemName);\r");
                strHtml.Append("\tif(objElem)\t{ objElem.value = sValue; }\r");
                strHtml.Append("} \r");

                // With a content record the publish-style commands are disabled for guests;
                // without one the generic variant below hides check-in, save and the library,
                // translate and comment commands.
                if (m_iContentID != 0)
                {
                    strHtml.Append("function " + MakeFunctionNameFromId(m_strFnEnableCMSCommands) + "(sEditorName, bEnable)\r");
                    strHtml.Append("{\r");
                    strHtml.Append("    var objInstance = eWebEditPro.instances[sEditorName];\r");
                    strHtml.Append("    if (objInstance)\r");
                    strHtml.Append("    {\r");
                    strHtml.Append("        var objToolbars = objInstance.editor.Toolbars();\r");
                    strHtml.Append("        if (objToolbars)\r");
                    strHtml.Append("        {\r");
                    strHtml.Append("            objToolbars.CommandItem(\"cmspublish\").Enable(bEnable);\r");
                    strHtml.Append("            objToolbars.CommandItem(\"cmscheckin\").Enable(bEnable);\r");
                    strHtml.Append("            objToolbars.CommandItem(\"cmssave\").Enable(bEnable);\r");
                    strHtml.Append("            objToolbars.CommandItem(\"cmsundocheckout\").Enable(bEnable);\r");
                    strHtml.Append("        }\r");
                    strHtml.Append("    }\r");
                    strHtml.Append("}\r");

                    // Registered by BaseJavaScript for guests when a content ID is set; it
                    // disables the four CMS commands and then the generic CMS buttons.
                    strHtml.Append("function " + MakeFunctionNameFromId(m_strFnInitNotLoggedIn) + "(sEditorName, strURL, strAutoURL)\r");
                    strHtml.Append("{\r");
                    strHtml.Append("    if(sEditorName == \"" + m_strEditorName + "\")");
                    strHtml.Append("    {\r");
                    strHtml.Append("        " + MakeFunctionNameFromId(m_strFnEnableCMSCommands) + "(sEditorName, false);\r");
                    strHtml.Append("        " + MakeFunctionNameFromId(m_strFnDisableGenCMSButtons) + "(sEditorName, strURL, strAutoURL);\r");
                    strHtml.Append("    }\r");
                    strHtml.Append("}\r");
                }
                else
                {
                    strHtml.Append("function " + MakeFunctionNameFromId(m_strFnEnableGenericCommands) + "(sEditorName, bEnable)\r");
                    strHtml.Append("{\r");
                    strHtml.Append("    var objInstance = eWebEditPro.instances[sEditorName];\r");
                    strHtml.Append("    if (objInstance)\r");
                    strHtml.Append("    {\r");
                    strHtml.Append("        var objToolbars = objInstance.editor.Toolbars();\r");
                    strHtml.Append("        if (objToolbars)\r");
                    strHtml.Append("        {\r");
                    strHtml.Append("            objToolbars.CommandItem(\"cmspublish\").Enable(bEnable);\r");
                    strHtml.Append("            objToolbars.CommandItem(\"cmscheckin\").setProperty(\"CmdVisible\", false);\r");
                    strHtml.Append("            objToolbars.CommandItem(\"cmssave\").setProperty(\"CmdVisible\", false);\r");
                    strHtml.Append("            objToolbars.CommandItem(\"cmsundocheckout\").Enable(bEnable);\r");
                    //the commands related the the CMS library or other CMS activities
                    strHtml.Append("            objToolbars.CommandItem(\"cmdlibrary\").setProperty(\"CmdVisible\", false);\r");
                    strHtml.Append("            objToolbars.CommandItem(\"jscmstranslate\").setProperty(\"CmdVisible\", false);\r");
                    strHtml.Append("            objToolbars.CommandItem(\"jscmscomment\").setProperty(\"CmdVisible\", false);\r");
                    strHtml.Append("        }\r");
                    strHtml.Append("    }\r");
                    strHtml.Append("}\r");

                    // Generic counterpart used when there is no content ID: it enables the
                    // remaining commands, hides the rest, then disables the generic CMS buttons.
                    strHtml.Append("function " + MakeFunctionNameFromId(m_strFnInitGenericFunc) + "(sEditorName, strURL, strAutoURL)\r");
                    strHtml.Append("{\r");
                    strHtml.Append("    if(sEditorName == \"" + m_strEditorName + "\")");
                    strHtml.Append("    {\r");
                    strHtml.Append("        " + MakeFunctionNameFromId(m_strFnEnableGenericCommands) + "(sEditorName, true);\r");
                    strHtml.Append("        " + MakeFunctionNameFromId(m_strFnDisableGenCMSButtons) + "(sEditorName, strURL, strAutoURL);\r");
                    strHtml.Append("    }\r");
                    strHtml.Append("}\r");
                }

                // Page-wide flag that keeps a second command from submitting while a submit is
                // already under way.
                strHtml.Append("var g_TellaraCMSHtmlEditSubmitRunning = false;\r");

                // Scans every form for an element named sElemName, saves the editor content and
                // submits each form holding it; the flag is cleared only when no form matched, so
                // a later command can try again.
                strHtml.Append("function DelayedSubmitContent(sElemName)\r");
                strHtml.Append("{\r");
                strHtml.Append("    if(g_TellaraCMSHtmlEditSubmitRunning) return;\r");
                strHtml.Append("    g_TellaraCMSHtmlEditSubmitRunning = true;\r");
                strHtml.Append("    var iCount = window.document.forms.length;\r");
                strHtml.Append("    var idx = 0;\r");
                strHtml.Append("    var objElem;\r");
                strHtml.Append("    var bFound = false;\r");
                strHtml.Append("    for (idx = 0; idx < iCount; idx++)\r");
                strHtml.Append("    {\r");
                strHtml.Append("        objElem = window.document.forms[idx].elements[sElemName];\r");
                strHtml.Append("        if(objElem)\r");
                strHtml.Append("        {\r");
                strHtml.Append("            bFound = true;\r");
                strHtml.Append("            eWebEditPro.save();\r");
                strHtml.Append("            window.document.forms[idx].submit();\r");
                strHtml.Append("        }\r");
                strHtml.Append("    }\r");
                strHtml.Append("    if(false == bFound) g_TellaraCMSHtmlEditSubmitRunning = false;\r");
                strHtml.Append("}\r");

                // The submit runs 100 ms later through setTimeout, and the editor name gets the
                // _Action suffix, so "Body" targets the form holding Body_Action.
                strHtml.Append("function SubmitContent(sElemName)\r");
                strHtml.Append("{\r");
                strHtml.Append("    setTimeout(\"DelayedSubmitContent(\\\"\" + sElemName + \"_Action\\\")\", 100);\r");
                strHtml.Append("}\r");

                // BaseJavaScript registers this name as a reset handler whenever the CMS toolbar
                // is shown; this gives it a function with no statements.
                strHtml.Append("function " + MakeFunctionNameFromId(m_strFnInitTBResetCMSCommands) + "(sEditorName)\r");
                strHtml.Append("{\r");
                strHtml.Append("}\r");
            }

            // Defines the onsave function that EncodeOnSaveJavaScript registers; that registration
            // needs this flag to have been set when this output was produced.
            if (m_bSafeEncode == true)
            {
                strHtml.Append("function " + MakeFunctionNameFromId(m_strFnEncodeOnSave) + "()\r{\r");
                // Works on the element linked to this editor, so the escaping is applied to the
                // value that is posted with the form.
                strHtml.Append("    var objElement = eWebEditPro.instances[\"" + m_strEditorName + "\"].linkedElement();\r");
                strHtml.Append("    var strHtmlValue = objElement.value;\r");
                // The & replacement must stay first. Otherwise the &quot;, &lt; and &gt; it
                // produces would be encoded again into &amp;quot; and so on. For example, a<"b"
                // becomes a&lt;&quot;b&quot;.
                strHtml.Append("    objElement.value = strHtmlValue.replace(/&/gi, '&amp;').replace(/\"/gi, '&quot;').replace(/</gi, '&lt;').replace(/>/gi, '&gt;');\r");
                // Sets the SafeEncode hidden field, which RenderCMSFields writes as False, to True
                // so the posted form reports that the content was escaped.
                strHtml.Append(MakeFunctionNameFromId("SetFieldValue") + "(\"" + MakeFieldNameFromId(FldNmSafeEncode) + "\", \"True\");\r");
                strHtml.Append("}\r");

                // Writes the value into every form that has a field of that name, not just the
                // first one found.
                strHtml.Append("function " + MakeFunctionNameFromId("SetFieldValue") + "(sFieldName, sNewValue)\r{\r");
                strHtml.Append("    for (var i = 0; i < window.document.forms.length; i++)\r");
                strHtml.Append("    {\r");
                strHtml.Append("    \t" + "var objForm = window.document.forms[i];\r");
                strHtml.Append("    \t" + "if(objForm)\r");
                strHtml.Append("    \t" + "{\r");
                strHtml.Append("    \t    if(\"undefined\" != typeof objForm)\r");
                strHtml.Append("    \t    {\r");
                strHtml.Append("        \t\t" + "//var anElem = Ek_findElementByName(aForm, sFieldName);\r");
                strHtml.Append("        \t\t" + "var objElem = objForm.elements[sFieldName];\r");
                strHtml.Append("    \t        if (objElem)\r");
                strHtml.Append("        \t\t" + "{\r");
                strHtml.Append("    \t            if(\"undefined\" != typeof objElem)\r");
                strHtml.Append("        \t\t    {\r");
                strHtml.Append("                         objElem.value = sNewValue;\r");
                strHtml.Append("    \t            }\r");
                strHtml.Append("    \t        }\r");
                strHtml.Append("    \t    }\r");
                strHtml.Append("    \t}\r");
                strHtml.Append("    }  \r");
                strHtml.Append("}\r");
            }

            // Library, translate and hyperlink handlers are emitted whatever the login or toolbar
            // flags.
            strHtml.Append("eWebEditProExecCommandHandlers[\"cmdlibrary\"] = function(sEditorName, strCmdName, strTextData, lData) \r");
            strHtml.Append("{ \r");
            // Window features for the popup: fixed 760 by 580 size, scrollbars and resizing on,
            // browser chrome off.
            strHtml.Append("\tvar lToolBar = \"toolbar=0,location=0,directories=0,,menubar=0,scrollbars=1,resizable=1,width=\" + 760 + \",height=\" + 580;\r");
            // CatPath gets the name without extension and .aspx is added afterwards; AutoNav,
            // declared empty by BeginJavaScript, is escaped into the query.
            strHtml.Append("\t\tewebchildwin = window.open('" + CatPath(m_strWorkareaPath, "mediamanager", false) + ".aspx?actiontype=library&scope=all&autonav=' + escape(AutoNav) + \"&EditorName=\" + sEditorName, 'Images', lToolBar);\r");
            strHtml.Append("} \r");

            strHtml.Append("eWebEditProExecCommandHandlers[\"jscmstranslate\"] = function(sEditorName, strCmdName, strTextData, lData) \r");
            strHtml.Append("{\r");
            strHtml.Append("\tvar lToolBar = \"toolbar=0,location=0,directories=0,,menubar=0,scrollbars=1,resizable=1,width=\" + 760 + \",height=\" + 580;\r");
            strHtml.Append("\t\tewebchildwin = window.open('" + CatPath(m_strWorkareaPath, "worldlingo", false));
            // Language IDs and content ID are written into the script as numeric literals now,
            // while the editor name is escaped in the browser when the command runs.
            strHtml.Append(".aspx?LangType=' + " + m_iLanguageID.ToString());
            strHtml.Append(" + '&DefaultContentLanguage=' + " + iSysDefaultLangID.ToString());
            strHtml.Append(" + '&htmleditor=' + escape(sEditorName) +'&id=' + " + m_iContentID.ToString() + ", 'Translation', lToolBar);\r");
            strHtml.Append("}\r");

            strHtml.Append("eWebEditProExecCommandHandlers[\"jshyperlink\"] = function(sEditorName, strCmdName, strTextData, lData)\r");
            strHtml.Append("{\r");
            // Opens the hyperlink list page from the workarea, passing the escaped editor name in
            // the query.
            strHtml.Append("\twindow.open('" + CatPath(m_strWorkareaPath, "hyperlinkpopup", false) + ".htm?editorName=' + escape(sEditorName), 'HyperlinkList', '');\r");
            strHtml.Append("}\r");

            return (strHtml.ToString());
        }

        /// <summary>
        /// Closes the comment and script block left open by BeginJavaScript.
        /// </summary>
        public string EndJavaScript()
        {
            return ("\r// -->\r</script>\r");
        }

        /// <summary>
        /// Returns an empty string unless content info is enabled; otherwise writes the hidden
        /// Action, ContentID, Language, SafeEncode and ContentType inputs plus the visible title
        /// box.
        /// </summary>
        public string RenderCMSFields(string strContentTitle, string strTitleLabel, bool bShowTitle)
        {
            StringBuilder strHtml = new StringBuilder();
            if (m_bIncInfoOnContent == true)
            {
                strHtml.Append("<span ");
                strHtml.Append(" id=\"" + MakeFieldNameFromId(FldNmContentInfo) + "\"");
                if (bShowTitle == false)
                {
                    // visibility:hidden hides the title area but keeps its layout space, and its
                    // inputs are still posted with the form.
                    strHtml.Append(" style=\"visibility:hidden\"");
                }
                strHtml.Append(">\r");
                strHtml.Append("<input name=\"" + MakeFieldNameFromId(FldNmAction) + "\" id=\"" + MakeFieldNameFromId(FldNmAction) + "\" type=\"hidden\" value=\"\" />\r");
                strHtml.Append("<input name=\"" + MakeFieldNameFromId(FldNmContentID) + "\" id=\"" + MakeFieldNameFromId(FldNmContentID) + "\" type=\"hidden\" value=\"" + m_iContentID.ToString() + "\" />\r");
                strHtml.Append("<input name=\"" + MakeFieldNameFromId(FldNmLanguage) + "\" id=\"" + MakeFieldNameFromId(FldNmLanguage) + "\" type=\"hidden\" value=\"" + m_iLanguageID.ToString() + "\" />\r");
                // SafeEncode starts as Boolean.FalseString, that is False, and only the
                // encode-on-save script changes it to True.
                strHtml.Append("<input name=\"" + MakeFieldNameFromId(FldNmSafeEncode) + "\" id=\"" + MakeFieldNameFromId(FldNmSafeEncode) + "\" type=\"hidden\" value=\"" + Boolean.FalseString + "\" />\r");
                // The label text is inserted as given, while the title value is HTML-encoded so
                // quotes or angle brackets in it stay inside the value attribute.
                strHtml.Append("<span id=\"" + m_strEditorName + "_TitleLabel\">" + strTitleLabel + "</span>&nbsp;&nbsp;\r");
                // we removed readonly attribute because otherwise is generates error in newer versions of IE (5.5 complains it is not supported)
                strHtml.Append("<input onkeydown=\"" + MakeFunctionNameFromId(FldNmStopEnter) + "()\" style=\"width:80%\" name=\"" + MakeFieldNameFromId(FldNmContentTitle) + "\" id=\"" + MakeFieldNameFromId(FldNmContentTitle) + "\" type=\"text\" value=\"" + WebUtility.HtmlEncode(strContentTitle) + "\" />\r");
                strHtml.Append("<input name=\"" + MakeFieldNameFromId(FldNmContentType) + "\" id=\"" + MakeFieldNameFromId(FldNmContentType) + "\" type=\"hidden\" value=\"" + m_strContentType + "\" />\r");
                strHtml.Append("</span>\r");
            }
            return (strHtml.ToString());
        }

        /// <summary>
        /// With bLoneJS true the registration comes in its own script block; with false it must be
        /// placed inside the block opened by BeginJavaScript.
        /// </summary>
        public string EncodeOnSaveJavaScript(bool bLoneJS)
        {
            StringBuilder strHtml = new StringBuilder();
            if (bLoneJS == true)
            {
                strHtml.Append("<script type=\"text/javascript\" language=\"javascript\">\r//<!--\r");
            }
            strHtml.Append("eWebEditPro.addEventHandler(\"onsave\", \"" + MakeFunctionNameFromId(m_strFnEncodeOnSave) + "()\");\r");
            if (bLoneJS == true)
            {
                strHtml.Append("\r// a -->\r</script>\r");
            }
            return (strHtml.ToString());
        }

        /// <summary>
        /// Writes the function the title box calls on keydown; in the IE event model it cancels key
        /// code 13, so Enter in the title does not submit the form.
        /// </summary>
        private void AppendEnterStop(StringBuilder strHtml)
        {
            strHtml.Append("function " + MakeFunctionNameFromId(FldNmStopEnter) + "()\r");
            strHtml.Append("{\r\r");
            strHtml.Append("\tif (typeof eWebEditPro == \"object\")\r");
            strHtml.Append("    {\r");
            strHtml.Append("        if(eWebEditPro.isIE)\r");
            strHtml.Append("        {\r");
            strHtml.Append("            if(13 == window.event.keyCode)\r");
            strHtml.Append("            {\r");
            strHtml.Append("                event.returnValue = false;\r");
            strHtml.Append("            }\r");
            strHtml.Append("        }\r");
            strHtml.Append("    }\r");
            strHtml.Append("}\r");
        }

        /// <summary>
        /// Converts backslashes to slashes, joins with a slash and runs the collapse twice, so a
        /// run of up to four slashes becomes one: ("/wa/", "java/x.js") gives /wa//java/x.js, then
        /// /wa/java/x.js.
        /// </summary>
        private string CatPath(string strBegin, string strEnd, bool bFinalSlash)
        {
            string strPath = "";
            strBegin = strBegin.Replace('\\', '/');
            strBegin = strBegin.Trim();
            strEnd = strEnd.Replace('\\', '/');
            strEnd = strEnd.Trim();
            strPath = strBegin + "/" + strEnd;
            if (bFinalSlash == true)
            {
                strPath += "/";
            }
            strPath = strPath.Replace("//", "/");
            strPath = strPath.Replace("//", "/");

            return (strPath);
        }
        /// <summary>
        /// Gives client functions an Ek + editor name prefix; the same argument always produces the
        /// same name, which is how registration and definition line up.
        /// </summary>
        private string MakeFunctionNameFromId(string strSuffix)
        {
            return ("Ek" + m_strEditorName + "_" + strSuffix.Trim());
        }

        /// <summary>
        /// Same naming rule as the static overload, with the stored, already trimmed editor name as
        /// the base.
        /// </summary>
        private string MakeFieldNameFromId(string strSuffix)
        {
            return (m_strEditorName + "_" + strSuffix.Trim());
        }
    }
}
