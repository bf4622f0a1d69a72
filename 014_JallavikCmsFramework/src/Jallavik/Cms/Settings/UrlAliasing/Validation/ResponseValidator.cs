/*
 * Checks the target of an alias lookup. A null target or an empty TargetURL yields MatchNotFound
 * alone. Otherwise a TargetURL ending in .sys or .config, with or without a following query,
 * yields ProhibitedExtension. An empty list means the target passed. validate only delegates to
 * ValidateTarget, which never reads RequestInformation.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using System.Text.RegularExpressions;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    public class ResponseValidator : IResponseValidator, Jallavik.Cms.ICmsObject
    {
        #region Constructors

        public ResponseValidator()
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

        public List<ResponseValidatorCode> validate(AliasData target)
        {
            return ValidateTarget(target);
        }

        #endregion

        #region Private methods

        private List<ResponseValidatorCode> ValidateTarget(AliasData target)
        {
            List<ResponseValidatorCode> returnValues = new List<ResponseValidatorCode>();
            Regex regex = new Regex(@"\.(sys($|\?))|\.(config($|\?))", RegexOptions.IgnoreCase);

            if (target != null && String.IsNullOrEmpty(target.TargetURL) == false)
            {
                // "/app/web.config?x=1" matches because "?" may follow the extension, while
                // "/a.config.bak" does not match.
                if (regex.IsMatch(target.TargetURL))
                {
                    returnValues.Add(ResponseValidatorCode.ProhibitedExtension);
                }
            }
            else
            {
                returnValues.Add(ResponseValidatorCode.MatchNotFound);
            }

            return returnValues;
        }

        #endregion
    }
}
