/*
 * Resolves an incoming request URL to the target of its alias. Physical templates are left alone
 * unless the settings allow overriding; otherwise the alias manager is asked first and the
 * regular-expression aliases second. A found target gets the alias's own query string and the
 * request's query string, merged by the configured or alias-specific action. It is then
 * HTML-decoded, prefixed with the site path, and given any cmsMode parameter from the request. An
 * empty TargetURL means no alias matched.
 */
namespace Jallavik.Cms.Settings.UrlAliasing
{
    using System;
    using System.Collections.Generic;
    using System.Collections.Specialized;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Settings.UrlAliasing.Dal;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Framework;
    using Newtonsoft.Json;
    using HttpContext = System.Web.HttpContext;

    public class UrlRequestManager : CmsBusinessObject, IUrlRequestManager
    {
        private UrlRequestManager() : base()
        {
        }

        public UrlRequestManager(EkRequestInformation requestInformation) : base(requestInformation) { }

        public AliasData GetTarget(Uri url, long LanguageId)
        {
            IAliasSettingsManager aliasSettingsProvider = Jallavik.Cms.ObjectFactory.GetAliasSettingsManager(RequestInformation);
            AliasSettings settings = aliasSettingsProvider.Get();
            IAliasManager aliasProvider = Jallavik.Cms.ObjectFactory.GetAliasManager(RequestInformation);
            AliasData results = new AliasData();
            
            if (string.IsNullOrEmpty(results.TargetURL))
            {
                // When templates may not be overridden, a URL that names a physical template
                // returns the empty AliasData at once and skips every alias lookup.
                if (!settings.OverrideTemplate)
                {
                    if (Utilities.IsPhysicalTemplate(url))
                    {
                        return results;
                    }
                }
            }
            
            if (string.IsNullOrEmpty(results.TargetURL))
            {
                results = aliasProvider.GetTarget(url, LanguageId);
            }

            if (string.IsNullOrEmpty(results.TargetURL))
            {
                //check the regular expression aliases.
                UrlAliasRegExBL urlAliasRegExBl = new UrlAliasRegExBL(RequestInformation);
                // Only TargetURL comes from the regex lookup; the other fields stay as the alias
                // manager set them.
                results.TargetURL = urlAliasRegExBl.GetTargetUrl(url);
            }


            if (!string.IsNullOrEmpty(results.TargetURL))
            {
                if (!string.IsNullOrEmpty(results.QueryString))
                {
                    // Leading and trailing ? and & are trimmed so the target alone decides the
                    // joiner; for example, target /p.aspx?id=5 with alias query ?x=1 becomes
                    // /p.aspx?id=5&x=1.
                    results.QueryString = results.QueryString.Trim('?', '&');
                    results.TargetURL += results.TargetURL.Contains("?") ? "&" + results.QueryString : "?" + results.QueryString;
                }
                EkEnumeration.QueryStringActionType processorQueryStringAction = settings.QueryStringAction;
                // The alias's own QueryStringAction overrides the site setting unless it is
                // Default.
                if (results.QueryStringAction != EkEnumeration.QueryStringActionType.Default)
                {
                    processorQueryStringAction = results.QueryStringAction;
                }

                if (!string.IsNullOrEmpty(url.Query))
                {
                    results.TargetURL = Utilities.ProcessQueryString(url.Query, results.TargetURL, processorQueryStringAction);
                }
            }

            if (!string.IsNullOrEmpty(results.TargetURL))
            {
                // Decoding runs before the site path is prepended, so only the resolved target is
                // decoded.
                results.TargetURL = System.Web.HttpUtility.HtmlDecode(results.TargetURL);
                results.TargetURL = RequestInformation.SitePath + results.TargetURL;
            }
            if (!string.IsNullOrEmpty(results.TargetURL))
            {
                if (!string.IsNullOrEmpty(url.Query))
                {
                    NameValueCollection queryParams = System.Web.HttpUtility.ParseQueryString(url.Query);
                    int qsVar = 0;
                    foreach (string queryParamKey in queryParams.AllKeys)
                    {
                        // The key match ignores case, but the Preview search below is
                        // case-sensitive.
                        if (queryParamKey != null && queryParamKey.ToLower() == "cmsmode")
                        {
                            results.TargetURL = Utilities.AppendQueryString(results.TargetURL, queryParamKey, queryParams[queryParamKey]);
                            // 16 is the length of "&cmsMode=Preview". If removing the first such
                            // occurrence still leaves cmsMode=Preview in the URL, that occurrence
                            // is dropped so the value appears only once.
                            qsVar = results.TargetURL.IndexOf("&cmsMode=Preview");
                            if (qsVar > -1 && results.TargetURL.Remove(qsVar, 16).IndexOf("cmsMode=Preview") > -1)
                            {
                                results.TargetURL = results.TargetURL.Remove(qsVar, 16);
                            }
                        }
                    }
                }
            }
            return results;
        }


    }
}
