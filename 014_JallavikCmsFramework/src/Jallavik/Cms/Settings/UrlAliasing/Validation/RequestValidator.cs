/*
 * Validates a requested URL for URL aliasing and returns every problem found, or an empty list
 * when it passes. ValidateByUrl reads the site path from a new RequestInformationManager and
 * strips it from the lowercased path to get the alias. It then runs three independent checks, so
 * one URL can produce several codes. A path under workarea adds RedirectOfSystemFile, and so does
 * an extension outside AliasSettingsManager's list. A .sys or .config ending adds
 * ProhibitedExtension.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.IO;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.Settings.UrlAliasing;

namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    public class RequestValidator : IRequestValidator, Jallavik.Cms.ICmsObject
    {
        #region Properties

        public List<RequestValidatorCode> messages { get; set; }

        #endregion

        #region Constructors

        public RequestValidator()
        { }

        #endregion

        #region Interface implementations

        /// <summary>
        /// Gets or sets RequestInformation
        /// </summary>
        public EkRequestInformation RequestInformation
        {
            get;
            set;
        }

        public List<RequestValidatorCode> validate(Uri url)
        {
            return ValidateByUrl(url);
        }

        #endregion

        #region Private methods

        private List<RequestValidatorCode> ValidateByUrl(Uri url)
        {
            List<RequestValidatorCode> responseCodes = new List<RequestValidatorCode>();
            EkRequestInformation request = new Jallavik.Cms.BusinessObjects.RequestInformationManager().GetRequestInformation();
            string alias = this.GetAlias(url, request.SitePath);

            // workarea prohibited
            Regex workareaRegex = new Regex(@"^/?workarea/", RegexOptions.IgnoreCase);
            // With site path "/" the alias loses its leading slash, so "/WorkArea/a.aspx" becomes
            // "workarea/a.aspx". The optional slash in the pattern lets both forms match.
            if (workareaRegex.IsMatch(alias))
            {
                responseCodes.Add(RequestValidatorCode.RedirectOfSystemFile);
            }

            // Check whether extension is allowed
            AliasSettingsManager manager = new AliasSettingsManager();
            if (manager.GetAllExtensionsOnly(0).Contains(this.GetFileExtension(url)) == false)
            {
                responseCodes.Add(RequestValidatorCode.RedirectOfSystemFile);
            }

            Regex regex = new Regex(@"\.(sys($|\?))|\.(config($|\?))", RegexOptions.IgnoreCase);
            if (regex.IsMatch(alias))
            {
                responseCodes.Add(RequestValidatorCode.ProhibitedExtension);
            }

            return responseCodes;
        }

        private string GetFileExtension(Uri url)
        {
            string extension = "";
            if (url.GetLeftPart(UriPartial.Path).EndsWith("/"))
            {
                extension = "/";
            }
            else
            {
                extension = Path.GetExtension(url.GetLeftPart(UriPartial.Path)).ToLower();
            }
            return extension;
        }

        private string GetAlias(Uri url, string sitePath)
        {
            string alias = string.Empty;
            char[] trimChars = { '/' };

            // A null site path is treated as empty, so the alias is just the lowercased local
            // path.
            if (null == sitePath)
            {
                sitePath = string.Empty;
            }

            alias = url.LocalPath.ToLower();

            if (sitePath == "/")
            {
                alias = alias.TrimStart(trimChars);
            }
            else if (sitePath.Length > 0)
            {
                // Replace removes every occurrence of the site path, not only a leading one: site
                // path "/site/" turns "/site/news/a.aspx" into "news/a.aspx".
                alias = alias.Replace(sitePath.ToLower(), string.Empty);
            }

            return alias;
        }

        #endregion

    }
}
