/*
 * Holds one character replacement rule for a configuration. Equality uses the matched character
 * and the configuration only.
 */
using System;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing.DataObjects
{
    [Serializable]
    public class ReplacementCharacter :CmsData<ReplacementCharacter>, IEquatable<ReplacementCharacter>
    {
        #region Public Properties

        public long Id { get; set; }
        public string MatchCharacter { get; set; }
        public string ReplaceCharacter { get; set; }
        public long ConfigId { get; set; }
        public bool IsDefault { get; set; }

        #endregion

        #region IEquatable

        /// <summary>
        /// ReplaceCharacter, Id and IsDefault are ignored, so two rules that match the same
        /// character in one configuration are equal even when their replacements differ. The string
        /// comparison is case-sensitive.
        /// </summary>
        public bool Equals(ReplacementCharacter other)
        {
            return this.MatchCharacter == other.MatchCharacter
                && this.ConfigId == other.ConfigId;
        }

        #endregion
    }
}
