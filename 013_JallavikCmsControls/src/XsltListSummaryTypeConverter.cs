/*
 * Supplies Visual Studio property-grid helpers for the controls. XsltListSummaryTypeConverter
 * offers a fixed set of XSLT choices. LocalizablePropTypeConverter suggests "res_"-prefixed
 * strings chosen by the edited control's class name and the property name, while still accepting
 * free text. LoginUITypeEditor opens a modal LoginDialog from the grid and hands the property
 * value back unchanged. The three types do not call one another; each is picked up by the designer
 * through the attributes of the properties that use it.
 */
using Jallavik.Cms.Common;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Globalization;
using System.Web.UI;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Only the list of standard values is overridden here. Whether typed values outside the list
    /// are allowed comes from DynamicParameterTypeConverter.
    /// </summary>
    internal class XsltListSummaryTypeConverter : DynamicParameterTypeConverter
    {
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // Five entries in display order. The first means binding data without a transform, and
            // the last is a prompt to replace with a path to a custom XSLT file.
            return new TypeConverter.StandardValuesCollection(new string[] 
            { 
                "None - Databind Only",
                "ecmNavigation", 
                "ecmTeaser",
                "ecmUnOrderedList",
                "(Path To Custom Xslt)"}
            );
        }
    }
    /// <summary>
    /// Gives localizable text properties a dropdown of suggested keys. Any typed string is still
    /// accepted as the value.
    /// </summary>
    internal class LocalizablePropTypeConverter : TypeConverter
    {
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context) { return true; }
        /// <summary>
        /// Supported but not exclusive, so the grid shows the dropdown yet keeps the field editable
        /// for arbitrary text.
        /// </summary>
        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context) { return false; }

        public override bool CanConvertFrom(ITypeDescriptorContext context, System.Type sourceType)
        {
            // Strings are always convertible; any other source type is left to the base
            // TypeConverter.
            if (typeof(string) == sourceType)
            {
                return true;
            }
            return base.CanConvertFrom(context, sourceType);
        }
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            // A null value becomes an empty string and a string is returned unchanged, so typed
            // text is stored verbatim without lookup.
            if (value == null)
            {
                return string.Empty;
            }
            else if (value is string)
            {
                return value;
            }
            return base.ConvertFrom(context, culture, value);
        }

        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            string[] strings = null;
            if (context != null)
            {
                // When context is given, context.Instance and context.PropertyDescriptor must be
                // non-null. Matching uses only the lowercased short class name, with no namespace,
                // so an instance of a class named Search yields "search".
                string typeName = context.Instance.GetType().Name.ToLower();
                switch (typeName)
                {
                    case "search":
                        // Property names are lowercased as well, so matching ignores case. For
                        // example, ButtonText on a Search instance becomes "buttontext" and gives
                        // {"", "res_srch_btn"}.
                        switch (context.PropertyDescriptor.Name.ToLower())
                        {
                            case "buttontext":
                                strings = new string[] { "", "res_srch_btn" };
                                break;
                            case "emptyresultmsg":
                                strings = new string[] { "", "res_srch_nohits" };
                                break;
                            default:
                                strings = new string[] { "" };
                                break;
                        }
                        break;
                    case "languageselect":
                        switch (context.PropertyDescriptor.Name.ToLower())
                        {
                            case "labelname":
                                strings = new string[] { "", "res_lngsel_lbl" };
                                break;
                            default:
                                strings = new string[] { "" };
                                break;
                        }
                        break;
                    case "indexsearch":
                        // This branch lowercases culture-invariantly, while every other branch
                        // uses ToLower with the current culture.
                        switch (context.PropertyDescriptor.Name.ToLowerInvariant())
                        {
                            case "buttontext":
                                strings = new string[] { "", "res_isrch_btn" };
                                break;
                            case "emptyresultmsg":
                                strings = new string[] { "", "res_isrch_nohits" };
                                break;
                            case "labelselect":
                                strings = new string[] { "", "res_isrch_slct" };
                                break;
                            case "labelequal":
                                strings = new string[] { "", "res_isrch_eqaul" };
                                break;
                            case "labellessthan":
                                strings = new string[] { "", "res_isrch_less" };
                                break;
                            case "labelgreaterthan":
                                strings = new string[] { "", "res_isrch_grter" };
                                break;
                            case "labelbetween":
                                strings = new string[] { "", "res_isrch_btween" };
                                break;
                            case "labelexactphrase":
                                strings = new string[] { "", "res_isrch_xact" };
                                break;
                            case "labelcontains":
                                strings = new string[] { "", "res_isrch_conts" };
                                break;
                            case "labelinputnumber":
                                strings = new string[] { "", "res_isrch_iputnum" };
                                break;
                            case "labelinputdate":
                                strings = new string[] { "", "res_isrch_iputdt" };
                                break;
                            case "labelon":
                                strings = new string[] { "", "res_isrch_on" };
                                break;
                            case "labelbefore":
                                strings = new string[] { "", "res_isrch_bfore" };
                                break;
                            case "labelafter":
                                strings = new string[] { "", "res_isrch_after" };
                                break;
                            case "labeldatebetween":
                                strings = new string[] { "", "res_isrch_dbtween" };
                                break;

                            default:
                                strings = new string[] { "" };
                                break;
                        }
                        break;
                    case "membership":
                        switch (context.PropertyDescriptor.Name.ToLower())
                        {
                            case "registerbuttontext":
                                // A property can offer several keys. Here the dropdown shows the
                                // empty entry plus four alternatives.
                                strings = new string[] { "", "res_mem_reg", "res_mem_act", "res_mem_unsub", "res_mem_rest_pwd" };
                                break;
                            case "resetbuttontext":
                                strings = new string[] { "", "res_mem_reset" };
                                break;
                            case "userexistsmessage":
                                strings = new string[] { "", "res_mem_xists" };
                                break;
                            case "usersuccessmessage":
                                // Again more than one key, here three alternatives after the empty
                                // entry, for different success cases.
                                strings = new string[] { "", "res_mem_add", "res_mem_unsub_succ", "res_mem_act_succ" };
                                break;
                            case "userupdatesuccessmessage":
                                strings = new string[] { "", "res_mem_update" };
                                break;
                            default:
                                strings = new string[] { "" };
                                break;
                        }
                        break;
                    case "contentrating":
                        switch(context.PropertyDescriptor.Name.ToLower())
                        {
                            case "alreadyratedmessage":
                                strings = new string[]{"", "res_ctrt_rated"};
                                break;
                            case "badlabel":
                                strings = new string[]{"", "res_ctrt_bad"};
                                break;
                            case "charsremaininglabel":
                                strings = new string[]{"", "res_ctrt_chars"};
                                break;
                            case "cookiesrequiredmessage":
                                strings = new string[]{"", "res_ctrt_cook"};
                                break;
                            case "feedbackheader":
                                strings = new string[]{"","res_ctrt_feed"};
                                break;
                            case "goodlabel":
                                strings = new string[]{"", "res_ctrt_good"};
                                break;
                            case "ratinglevellabel":
                                strings = new string[]{"", "res_ctrt_lvl"};
                                break;
                            case "thankyoumessage":
                                strings = new string[]{"", "res_ctrt_thnk"};
                                break;
                            case "totalratingslabel":
                                strings = new string[]{"", "res_ctrt_ttl"};
                                break;
                            case "usercommentsheader":
                                strings = new string[]{"", "res_ctrt_cmnt"};
                                break;
                            case "validationmessage":
                                strings = new string[]{"", "res_ctrt_vld"};
                                break;
                            default:
                                strings = new string[]{""};
                                break;
                        }
                        break;
                    case "personalizationmanager":
                        switch (context.PropertyDescriptor.Name.ToLower())
                        {
                            case "headertext":
                                strings = new string[]{"", "res_pcm_header"};
                                break;
                            case "resetlinktext":
                                strings = new string[]{"", "res_pcm_resetstate"};
                                break;
                            case "resetlinktooltip":
                                strings = new string[]{"", "res_pcm_reset_alt"};
                                break;
                            case "currentuserbuttontext":
                                strings = new string[]{"", "res_pcm_usrscope"};
                                break;
                            case "publicuserbuttontext":
                                strings = new string[]{"", "res_pcm_shrscope"};
                                break;
                            case "personalizescopetext":
                                strings = new string[]{"", "res_pcm_scptxt"};
                                break;
                            case "personalizestarttext":
                                strings = new string[]{"", "res_pcm_start"};
                                break;
                            case "addcontenttext":
                                strings = new string[]{"", "res_pcm_add"};
                                break;
                            case "addcontentexittext":
                                strings = new string[]{"", "res_pcm_addexit"};
                                break;
                            case "personalizeexittext":
                                strings = new string[]{"", "res_pcm_exit"};
                                break;
                            default:
                                strings = new string[]{""};
                                break;                                                              
                        }
                        break;
                    // A class that is not listed above gets only the empty entry, so the dropdown
                    // offers nothing beyond clearing the value.
                    default:
                        strings = new string[] { "" };
                        break;
                }
            }
            else
            {
                // A null context takes the same single-empty-entry path, so the instance and
                // descriptor are never touched.
                strings = new string[] { "" };
            }
            // Every branch builds an array whose first element is "", so the dropdown always
            // starts with an empty choice.
            return new TypeConverter.StandardValuesCollection(strings);
        }

    }


    /// <summary>
    /// Designer editor that shows a login dialog instead of editing the property's value.
    /// </summary>
    public class LoginUITypeEditor : UITypeEditor
    {
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            // Modal is reported only when both the context and its Instance are present. Otherwise
            // the base UITypeEditor style applies, which means no editor button.
            if (context != null)
            {
                if (context.Instance != null)
                {
                    return UITypeEditorEditStyle.Modal;
                }
                else
                {
                    return base.GetEditStyle(context);
                }
            }
            else
            {
                return base.GetEditStyle(context);
            }

        }
        public override object EditValue(ITypeDescriptorContext context, System.IServiceProvider provider, object value)
        {
            // The dialog opens only when context, provider and context.Instance are all non-null.
            // Every other path just returns the incoming value.
            if ((context != null && provider != null))
            {
                if (context.Instance != null)
                {
                    // The dialog's result is ignored and the value is returned unchanged, so
                    // editing never alters the property itself. The dialog is disposed once
                    // ShowDialog returns.
                    LoginDialog dlgLogin = new LoginDialog();
                    dlgLogin.ShowDialog();
                    dlgLogin.Dispose();
                    return value;
                }
                else
                {
                    return value;
                }
            }
            else
            {
                return value;
            }
        }
    }
}
