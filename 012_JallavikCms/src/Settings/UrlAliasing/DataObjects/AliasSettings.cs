/*
 * Holds the URL aliasing settings for one site. There is one on or off flag for aliasing as a
 * whole, for redirects, and for each alias type, plus fallback, a default replacement character
 * and the query-string action. It has no behaviour of its own.
 */
using System;
using System.Collections.Generic;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing.DataObjects
{
    [Serializable]
    public class AliasSettings : CmsData<AliasSettings>
    {
        #region Constructors
        public AliasSettings(){}
               #endregion

        #region Helper Properties
        public long SiteID { get; set; }
        
        public Boolean IsAliasingEnabled { get; set; }
        public Boolean IsURLRedirectEnabled { get; set; }
        public Boolean IsManualAliasingEnabled { get; set; }
        public Boolean IsFolderAliasingEnabled { get; set; }
        public Boolean IsTaxonomyAliasingEnabled { get; set; }
        public Boolean IsUserAliasingEnabled { get; set; }
        public Boolean IsGroupAliasingEnabled { get; set; }
        public Boolean IsRegExAliasingEnabled { get; set; }
        public Boolean IsAliasFallbackEnabled { get; set; }
        /// <summary>
        /// Stored as a string, not a char, so it may hold more than one character or be null when
        /// unset.
        /// </summary>
        public String DefaultReplacementCharacter { get; set; }
        public EkEnumeration.QueryStringActionType QueryStringAction { get; set; }

        //legacy properties
        public Boolean OverrideTemplate { get; set; }
        /// <summary>
        /// Both legacy replacement fields start as null, since the constructor assigns nothing.
        /// </summary>
        public List<ReplacementCharacter> DefaultReplaceCharList { get; set; }
        public String DefaultReplaceCharString { get; set; }
        #endregion

        #region Operations
        #endregion
    }
}
