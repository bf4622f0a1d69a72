/*
 * Shows a design-time diagnostic list for the framework's web controls and writes nothing at
 * runtime. RenderContents calls Fill only in the designer. Fill turns off the wrapper tags and
 * runs BuildOutput, which probes the site path, whether the web service exists and a test login
 * call, then stores the result in Text as an HTML list. Each probe has its own try, so one failure
 * adds error entries without hiding the others.
 */
using System;
using System.Text;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.ComponentModel;
using System.Security.Cryptography;
using System.IO;
using Jallavik.Cms.Common;
using Jallavik.Cms;



namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Provides debug for the web controls to help trouble shooting
    /// within the Jallavik Framework.
    /// </summary>

    [ToolboxData("<{0}:DesignTimeDiagnostic runat=server></{0}:DesignTimeDiagnostic>")]
    public class DesignTimeDiagnostic : EkWebControl
    {

        /// <summary>
        /// Suppresses the wrapper tags and executes BuildOutput().
        /// </summary>
        public override void Fill()
        {
            // Set before BuildOutput so the diagnostic list is written without wrapper tags.
            SuppressWrapperTags = true;
            BuildOutput();
        }


        /// <summary>
        /// Renders the inner contents to the webpage.
        /// </summary>
        /// <param name="writer"></param>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                // At runtime nothing is written. Any exception here is swallowed and produces no
                // output.
                if (DesignTime)
                {
                    Fill();
                    writer.Write(DesignTimeParse(Text));

                    base.RenderContents(writer);
                }
            }
            catch
            {

            }
        }
        #region Diag Output

        /// <summary>
        /// These re-declared members only forward to the base and are marked non-browsable to keep
        /// them out of the designer's property grid.
        /// </summary>
        [Browsable(false)]
        public string Authenticated
        {
            get { return base.Authenticated; }
        }
        [Browsable(false)]
        public bool Hide
        {
            get { return base.Hide; }
            set { base.Hide = value; }
        }

        [Browsable(false)]
        public int Language
        {
            get
            {
                return base.Language;
            }
            set
            {
                base.Language = value;
            }
        }

        [Browsable(false)]
        public bool SuppressWrapperTags
        {
            get
            {
                return base.SuppressWrapperTags;
            }
            set
            {
                base.SuppressWrapperTags = value;
            }
        }

        [Browsable(false)]
        public string WrapTag
        {
            get
            {
                return base.WrapTag;
            }
            set
            {
                base.WrapTag = value;
            }
        }


        /// <summary>
        /// Writes one list item with the key in bold. The value is appended as given, so exception
        /// text appears verbatim.
        /// </summary>
        private void AddListElement(StringBuilder str, string key, string val)
        {
            str.Append("<li><b>");
            str.Append(key);
            str.Append("</b>");
            str.Append(val);
            str.Append("</li>");
        }

        /// <summary>
        /// Builds the diagnostic output at design time.
        /// </summary>
        protected override void BuildOutput()
        {
            try
            {
                // At runtime BuildOutput leaves Text untouched.
                if (DesignTime)
                {
                    System.Text.StringBuilder sb = new System.Text.StringBuilder();
                    sb.Append("<ul>");
                    try
                    {
                        AddListElement(sb, "Web Service Path: ", CmsConnection.GetSitePath());
                    }
                    catch (Exception e)
                    {
                        AddListElement(sb, "Web Service Path: ", "Error");
                        AddListElement(sb, "Web Service Path Error: ", e.ToString());
                    }
                    try
                    {
                        AddListElement(sb, "Web Service Exists: ", CmsConnection.WSExists.ToString());
                    }
                    catch (Exception e)
                    {
                        AddListElement(sb, "Web Service Exists: ", "Error");
                        AddListElement(sb, "Web Service Exists Error: ", e.ToString());
                    }
                    try
                    {
                        // The login test returns markup from the web service, which is placed
                        // after a line break in the list item.
                        AddListElement(sb, "Test Login Control: <br />", WebServiceWorking());
                    }
                    catch (Exception e)
                    {
                        AddListElement(sb, "Test Login Control: ", "Error");
                        AddListElement(sb, "Test Login Control Error: ", e.ToString());
                    }

                    sb.Append("</ul>");
                    Text = sb.ToString();
                }
            }
            catch (Exception ex)
            {
                // A failure outside the individual probes replaces the whole list with the
                // exception text.
                Text = DesignTimeParse(ex.ToString());
            }
        }

        private string WebServiceWorking()
        {
            if (DesignTime)
            {
                // Calls ShowLogin with fixed arguments only in the designer; at runtime it returns
                // an empty string.
                return Connection.ws.ShowLogin(1033, false, false, true, CmsWebService.AutoAddUserTypes.None);
            }
            return string.Empty;
        }
        #endregion
    }
}//end namespace
