/*
 * Builds the HTML snippets that place a call-to-action on a page, in two forms. GetEmbedCode goes
 * through FinalEmbedCode, which formats a JSONP-style request URL for the call-to-action gethtml
 * API and fills it into the script template from EmbedScriptTag. The script is compressed with the
 * YUI JavaScriptCompressor, and ProcessEmbed wraps it in a span container between start and end
 * HTML comments. GetRawHtml instead renders the call-to-action itself through GetDestinationTag:
 * an anchor carrying tracking query parameters, with an image, button or text inside. Both paths
 * make URLs absolute with BuildUrl, which reads HttpContext.Current, so they need a live web
 * request.
 */
using System;
using System.Globalization;
using System.IO;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Yahoo.Yui.Compressor;

namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using Jallavik.Cms.CampaignManagement;

    /// <summary>
    /// Keeps no state of its own beyond the request information from the base class; every call
    /// builds its markup from scratch.
    /// </summary>
    internal class CTAEmbedManager : CmsBusinessObject, ICTAEmbedManager
    {
        #region Constants

        /// <summary>
        /// The dynamic id ends in a new Guid on each call, so two embeds of the same call-to-action
        /// on one page get distinct inner containers; id 12 of type Button gives "cta-12-Button-"
        /// followed by the Guid.
        /// </summary>
        private const string CTADynamicId = "cta-{0}-{1}-{2}";
        /// <summary>
        /// The master id has no Guid, so it is the same for every embed of one call-to-action and
        /// type, e.g. "cta-12-Button".
        /// </summary>
        private const string CTAMasterId = "cta-{0}-{1}";
        private const string CssClassName = "ux-jallavik-cta-embed";
        private const string EmbedStartComment = " <!-- Start Jallavik Call-to-Action Code --> ";
        private const string EmbedEndComment = " <!-- End Jallavik Call-to-Action Code --> ";
        /// <summary>
        /// FinalEmbedCode fills placeholders 0 to 9. The '+callbackName+' and '+ctaurlreferrer+'
        /// pieces close and reopen the JavaScript string once FormatScriptString wraps the URL in
        /// single quotes, so the browser joins those two values in at run time.
        /// </summary>
        private const string WebAPI = "{0}api/ux/campaignmanagement/CallToAction/{1}/gethtml/?lang={2}&preview={3}&callback='+callbackName+'&version={4}&urlreferrer='+ctaurlreferrer+'&utm_source={5}&utm_medium={6}&utm_term={7}&utm_content={8}&utm_campaign={9}";
        private const string DefaultCampaignSource = "website";
        private const string DefaultCampaignMedium = "website";
        /// <summary>
        /// Carries the same five tracking parameters as the API URL; GetFormatedCustomCampaignUrl
        /// uses it for the link in the raw HTML.
        /// </summary>
        private const string CustomCampaignUrl = "utm_source={0}&utm_medium={1}&utm_term={2}&utm_content={3}&utm_campaign={4}";

        #endregion Constants
        #region Construction

        /// <summary>
        /// Private constructor so not to allow creation of this class without EkRequestInformation.
        /// </summary>
        private CTAEmbedManager()
        { }

        /// <summary>
        /// Parameterized constructor
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation object</param>
        public CTAEmbedManager(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }

        #endregion

        #region Public

        /// <summary>
        /// To Get Call To Action Embed code
        /// </summary>
        /// <param name="callToActionData">callToActionData</param>
        /// <returns>Embed code</returns>
        [ValidationMethod]
        public string GetEmbedCode(CallToActionData callToActionData)
        {
            // Delegates with no campaign data, so the request URL gets the default source and
            // medium.
            return FinalEmbedCode(callToActionData);
        }

        ///<summary>
        /// To Get Call To Action Embed code
        /// </summary>        
        /// <param name="callToActionData">callToActionData</param>
        /// <param name="customCampaignData">customCampaignData</param>
        /// <returns></returns>
        public string GetEmbedCode(CallToActionData callToActionData, CustomCampaignData customCampaignData)
        {
            return FinalEmbedCode(callToActionData, customCampaignData);
        }

        ///<summary>
        /// To Get Call To Action raw html
        /// </summary>        
        /// <param name="callToActionData">callToActionData</param>
        /// <param name="ctaVersion">ctaVersion</param>
        /// <param name="customCampaignData">customCampaignData</param>
        /// <returns></returns>
        public string GetRawHtml(CallToActionData callToActionData, CTAVersion ctaVersion = CTAVersion.One, CustomCampaignData customCampaignData = null)
        {
            // Only CTAVersion.One has a renderer, so any other version, or a null call-to-action,
            // gives an empty string.
            string htmlCode = string.Empty;

            if (callToActionData != null)
            {
                if (ctaVersion == CTAVersion.One)
                {
                    htmlCode = ProcessCtahtmlCode_Version1(callToActionData, customCampaignData);
                }
            }
            else
            {
                Log.WriteMessage("CallToActionData is null", LogLevel.Warning);
            }

            return htmlCode;
        }

        #endregion Public

        /// <summary>
        /// To Get Call To Action Embed code
        /// </summary>
        /// <param name="callToActionData">callToActionData</param>
        /// <param name="customCampaignData">customCampaignData</param>
        /// <returns>Embed code</returns>
        private string FinalEmbedCode(CallToActionData callToActionData, CustomCampaignData customCampaignData = null)
        {
            // When callToActionData is null, a warning is logged and this empty string is
            // returned.
            string embedCode = string.Empty;

            if (callToActionData != null)
            {
                // Both ids come from the same id and type; the dynamic one becomes the script's
                // target and the master one the outer span.
                string dynamicContainerCtaId = GenerateDynamicCtaId(callToActionData.Id,callToActionData.ActionTypeData.CallToActionType);
                string masterContainerCtaId = GenerateMasterCtaId(callToActionData.Id, callToActionData.ActionTypeData.CallToActionType);
                var webUrl  = string.Empty;
                // The template contains placeholders and doubled braces, so it only becomes valid
                // JavaScript after the string.Format below.
                var scriptTaglogic = EmbedScriptTag();
                if (customCampaignData != null)
                {
                    // Preview is always false, and the version is CTAVersion.One's hash code,
                    // which for an enum is its underlying value. Each campaign value is
                    // URL-encoded, and blank ones become empty. BuildUrl then prefixes the current
                    // request's scheme, host and port.
                    webUrl = BuildUrl(string.Format(WebAPI, RequestInformation.SitePath, callToActionData.Id, RequestInformation.ContentLanguage, false, CTAVersion.One.GetHashCode(), ValidateCustomCampaignValue(customCampaignData.Source), ValidateCustomCampaignValue(customCampaignData.Medium), ValidateCustomCampaignValue(customCampaignData.Term), ValidateCustomCampaignValue(customCampaignData.Content), ValidateCustomCampaignValue(customCampaignData.Name)));
                }
                else
                {
                    // Without custom campaign data, source and medium default to "website" and
                    // term, content and campaign stay empty.
                    webUrl = BuildUrl(string.Format(WebAPI, RequestInformation.SitePath, callToActionData.Id, RequestInformation.ContentLanguage, false, CTAVersion.One.GetHashCode(), ValidateCustomCampaignValue(DefaultCampaignSource), ValidateCustomCampaignValue(DefaultCampaignMedium), string.Empty, string.Empty, string.Empty));
                }

                // Both values are quoted so they become JavaScript string literals where the
                // template uses them.
                string cta_embedlogic = string.Format(scriptTaglogic, FormatScriptString(webUrl),FormatScriptString(dynamicContainerCtaId));
                // Besides compressing, this wraps the script in a script element.
                cta_embedlogic = CompressEmbedCode(cta_embedlogic);

                embedCode = ProcessEmbed(dynamicContainerCtaId, masterContainerCtaId, cta_embedlogic);
            }
            else
            {
                Log.WriteMessage("CallToActionData is null", LogLevel.Warning);
            }

            return embedCode;
        }

        /// <summary>
        /// To Get Call To Action Embed code
        /// </summary>
        /// <param name="dynamicContainerCtaId">Guid</param>
        /// <param name="masterContainerCtaId">Container Id</param>
        /// <param name="scriptTag">Script tag</param>
        /// <returns></returns>
        private static string ProcessEmbed(string dynamicContainerCtaId, string masterContainerCtaId,string scriptTag)
        {
            // Output order: start comment, a newline, the rendered span markup, a newline, then
            // the end comment.
            string embedCode = EmbedStartComment + System.Environment.NewLine;
            using (StringWriter sw = new StringWriter())
            {
                HtmlTextWriter htmlWriter = new HtmlTextWriter(sw);

                // InnerHtml must be set before the child span is added, because setting InnerHtml
                // replaces the control's children. The script therefore renders ahead of the empty
                // dynamic span inside the master span.
                HtmlGenericControl divCtaMasterContainer = CreateInLineElementControl(masterContainerCtaId);
                divCtaMasterContainer.Attributes["class"] = CssClassName;
                divCtaMasterContainer.InnerHtml = scriptTag;
                divCtaMasterContainer.Controls.Add(CreateInLineElementControl(dynamicContainerCtaId));

                divCtaMasterContainer.RenderControl(htmlWriter);
                embedCode = embedCode + sw.ToString();
            }

            return embedCode + System.Environment.NewLine + EmbedEndComment;
        }

        /// <summary>
        /// Wraps the value in single quotes as given, e.g. cta-1 becomes 'cta-1'.
        /// </summary>
        private static string FormatScriptString(string value)
        {
            return String.Format("'{0}'",value);
        }

        /// <summary>
        /// Gives the URL-encoded value, or empty for null, empty or whitespace input; "spring sale"
        /// becomes "spring+sale".
        /// </summary>
        private string ValidateCustomCampaignValue(string value)
        {
            return !string.IsNullOrEmpty(value) && !string.IsNullOrWhiteSpace(value) ? HttpUtility.UrlEncode(value) : string.Empty;
        }

        private static string EmbedScriptTag()
        {
            // In the browser, the script picks a random global name "processEmbed" plus a number,
            // retrying up to 1000 times while that name is taken, then appends an async script
            // element to the body. The callback removes that element, parses data.Html through a
            // scratch div, appends its first node to the element with the dynamic id, and clears
            // the div. Braces are doubled for string.Format.
            return @"(function (global) {{
				function generateCallbackName() {{
					return 'processEmbed' + Math.floor(1000000*Math.random());
				}};
				var callbackName = generateCallbackName(),ekscriptElm = document.createElement('script'),ektempdiv = document.createElement('div');
                var ctaurlreferrer = encodeURIComponent(document.URL);
				for(var i = 0; i < 1000 && (callbackName in global); i++) {{
					callbackName = generateCallbackName();
				}};
                (function () {{
                    ekscriptElm.type = 'text/javascript',ekscriptElm.async = true,
                    ekscriptElm.src = {0};
                    document.body.appendChild(ekscriptElm);
                }})();
                global[callbackName] = function (data) {{
                    document.body.removeChild(ekscriptElm);
                    ekscriptElm = null;                  
                    document.getElementById({1}).appendChild(Decode(data.Html));
                    ektempdiv.innerHTML = '';
                }};
                function Decode(input) {{
                    ektempdiv.innerHTML = input;
                    return ektempdiv.childNodes.length === 0 ? '' : ektempdiv.childNodes[0];
                }};
            }})(this);";
          
        }

        private string CompressEmbedCode(string embedlogic)
        {
            string finalScript;
            try
            {
                // If compression throws for any reason, the uncompressed script is used, so an
                // embed is still produced.
                finalScript = new JavaScriptCompressor().Compress(embedlogic);
            }
            catch
            {
                finalScript = embedlogic;
            }
            return string.Format(" <script type='text/javascript'>\r\n           {0}\r\n            </script> ",finalScript);
        }

        /// <summary>
        /// The referrer is taken only from custom campaign data when it is non-empty; the anchor
        /// tree is rendered to a string.
        /// </summary>
        private string ProcessCtahtmlCode_Version1(CallToActionData callToAction,CustomCampaignData customCampaignData = null)
        {
            string cta_html = string.Empty;
            using (StringWriter sw = new StringWriter())
            {
                HtmlTextWriter htmlWriter = new HtmlTextWriter(sw);
                string urlReferrer = string.Empty;
                if (customCampaignData != null && !string.IsNullOrEmpty(customCampaignData.CTAUrlReferrer))
                {
                    urlReferrer = customCampaignData.CTAUrlReferrer;
                }
                GetDestinationTag(callToAction, customCampaignData, urlReferrer).RenderControl(htmlWriter);
                cta_html = sw.ToString();

            }
            return cta_html;
        }

        private HtmlGenericControl GetDestinationTag(CallToActionData callToAction, CustomCampaignData customCampaignData = null, string urlReferrer = null)
        {
            // Example: destination "/offer?x=1" with id 7, title "Buy now" and no campaign data
            // becomes
            // "/offer?x=1&calltoaction_id=7&calltoaction_title=Buy+now&utm_source=website&utm_medium=website&utm_term=&utm_content=&utm_campaign=".
            var destinationUrl = callToAction.Destination;

            var defaultparam = "calltoaction_id=" + callToAction.Id
                                + "&calltoaction_title=" +
                                    ValidateCustomCampaignValue(callToAction.Title)
                                + "&" + GetFormatedCustomCampaignUrl(callToAction,customCampaignData);

            destinationUrl = destinationUrl.Contains("?") ? destinationUrl + "&" + defaultparam : destinationUrl + "?" + defaultparam;

            // The encoded referrer is appended last, after the campaign parameters.
            if (!string.IsNullOrEmpty(urlReferrer))
            {
                destinationUrl = destinationUrl + "&urlreferrer=" + ValidateCustomCampaignValue(urlReferrer);
            }
            HtmlGenericControl anchorCtaContainer = CreateAnchorControl(destinationUrl, callToAction.IsOpenNewWindow);
            // The Image and Button types need the matching data subclass; if the cast fails, the
            // anchor stays empty. Any other type puts Text in as raw inner HTML.
            switch (callToAction.ActionTypeData.CallToActionType)
            {
                case CallToActionType.Image:
                    var imageCtaData = callToAction.ActionTypeData as ImageCTAData;
                    if (null != imageCtaData)
                    {
                        anchorCtaContainer.Controls.Add(CreateImageControl(imageCtaData.Text, imageCtaData.ImagePath));
                    }

                    break;
                case CallToActionType.Button:
                    var buttonCtaData = callToAction.ActionTypeData as ButtonCTAData;
                    if (null != buttonCtaData)
                    {
                        anchorCtaContainer.Controls.Add(CreateButtonControl(buttonCtaData.Text));
                    }
                    break;
                default:
                    anchorCtaContainer.InnerHtml = callToAction.ActionTypeData.Text;
                    break;
            }
            return anchorCtaContainer;
        }

        private string GetFormatedCustomCampaignUrl(CallToActionData callToAction, CustomCampaignData customCampaignData)
        {
            string campaignUrl = string.Empty;
            if (customCampaignData != null)
            {
                campaignUrl = string.Format(CustomCampaignUrl, ValidateCustomCampaignValue(customCampaignData.Source),
                ValidateCustomCampaignValue(customCampaignData.Medium), ValidateCustomCampaignValue(customCampaignData.Term),
                ValidateCustomCampaignValue(customCampaignData.Content), ValidateCustomCampaignValue(customCampaignData.Name));
            }
            else
            {
                campaignUrl = string.Format(CustomCampaignUrl, ValidateCustomCampaignValue(DefaultCampaignSource), ValidateCustomCampaignValue(DefaultCampaignMedium)
                , string.Empty, string.Empty, string.Empty);
            }
            return campaignUrl;

        }
        private static HtmlGenericControl CreateInLineElementControl(string dynamicId)
        {
            return new HtmlGenericControl("span") { ID = dynamicId, InnerHtml = string.Empty };
        }

        private HtmlGenericControl CreateAnchorControl(string destination, bool isOpenNewWindow = false)
        {
            HtmlGenericControl anchorControl = new HtmlGenericControl("a");
            // Destinations that start with "http" in any case, including "https", are kept; others
            // are made absolute on the current host.
            anchorControl.Attributes["href"] = destination.ToLower().StartsWith("http") ? destination : BuildUrl(destination);
            if (isOpenNewWindow)
            {
                anchorControl.Attributes["target"] = "_blank";
            }
            return anchorControl;
        }

        private HtmlGenericControl CreateImageControl(string title, string src)
        {
            HtmlGenericControl imageControl = new HtmlGenericControl("img");
            imageControl.Attributes["title"] = title;
            // The image source always goes through BuildUrl, and the style limits its width to its
            // container.
            imageControl.Attributes["src"] = BuildUrl(src);
            imageControl.Attributes["style"] = "max-width: 100%";
            return imageControl;
        }

        private static HtmlGenericControl CreateButtonControl(string title)
        {
            // The title serves as both the tooltip and the visible label of the button.
            HtmlGenericControl imageControl = new HtmlGenericControl("button");
            imageControl.Attributes["title"] = title;
            imageControl.InnerHtml = title;
            return imageControl;
        }

        private static string GenerateDynamicCtaId(long ctaId, CallToActionType type)
        {
            // A new Guid on each call means the dynamic id never repeats across calls.
            var guidId = Guid.NewGuid();
            return String.Format(CTADynamicId, ctaId,type, guidId);
        }

        private static string GenerateMasterCtaId(long ctaId, Common.CallToActionType type)
        {
            return String.Format(CTAMasterId, ctaId,type);
        }

        /// <summary>
        /// The build url.
        /// </summary>
        /// <param name="value">
        /// The value.
        /// </param>
        /// <returns>
        /// The <see cref="string"/>.
        /// </returns>
        private string BuildUrl(string value)
        {
            string newEntityUrlViewer = string.Empty;
            if (value != null)
            {
                value = "/" + value.TrimStart('/');
                string port = string.Empty;
                if (HttpContext.Current.Request.Url.Port != 80)
                {
                    port = ":" + HttpContext.Current.Request.Url.Port.ToString(CultureInfo.InvariantCulture);
                }

                newEntityUrlViewer = BuildScheme() + HttpContext.Current.Request.Url.Host.TrimEnd('/') + port + value;
            }

            return newEntityUrlViewer;
        }

        /// <summary>
        /// The build scheme.
        /// </summary>
        /// <returns>
        /// The <see cref="string"/>.
        /// </returns>
        private static string BuildScheme()
        {
            return string.Format("{0}://", HttpContext.Current.Request.Url.Scheme);
        }
    }
}
