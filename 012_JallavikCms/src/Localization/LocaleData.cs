/*
 * Describes one language: its numeric ids, names, culture strings, flag and fallback, and its
 * LanguageState. Read-only properties derive display values from these fields: a combined HTML
 * name, the text direction, enabled flags, and markers parsed from XmlLang. The nested comparer
 * treats two locales as the same when their Id matches.
 */
using Jallavik.Cms.Settings;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Localization
{
    [Serializable]
    public class LocaleData
    {
        #region Constants
        
        /// <summary>
        /// IsCustomCulture reports true only when LCID equals this constant.
        /// </summary>
        const int LocaleCustomUnspecified = 0x1000;

        #endregion

        #region Constructors

        /// <summary>
        /// Sets every stored property from its argument in a single step; the derived properties
        /// need no setup beyond this.
        /// </summary>
        public LocaleData(int id, int lcid, string englishName, string nativeName, bool isRightToLeft,
            string loc, string culture, string uiCulture, string langCode, string xmlLang, string flagFile, string flagUrl, 
            int fallbackId, LanguageState state
        )
        {
            this.Id = id;
            this.LCID = lcid;
            this.LanguageState = state;
            this.EnglishName = englishName;
            this.NativeName = nativeName;
            this.IsRightToLeft = isRightToLeft;
            this.Loc = loc;
            this.Culture = culture;
            this.UICulture = uiCulture;
            this.LangCode = langCode;
            this.XmlLang = xmlLang;
            this.FlagFile = flagFile;
            this.FlagUrl = flagUrl;
            this.FallbackId = fallbackId;
        }

        /// <summary>
        /// Protected, so only derived types can create an instance with every field left at its
        /// default.
        /// </summary>
        protected LocaleData()
        {
        }

        #endregion

        #region Methods
        #endregion

        #region Helper Properties

        public int Id { get; set; }
        /// <summary>
        /// Both bounds are inclusive, so an LCID of 0 fails validation and 1048575 passes.
        /// </summary>
        [RangeValidator(1, RangeBoundaryType.Inclusive, 1048575, RangeBoundaryType.Inclusive, MessageTemplate = "A valid Microsoft LCID is required.")]
        public int LCID { get; set; }
        [StringLengthValidator(50)]
        public string EnglishName { get; set; }
        [StringLengthValidator(50)]
        public string NativeName { get; set; }
        /// <summary>
        /// Returns an HTML fragment for display. When NativeName is empty, or equals EnglishName,
        /// only the English name is shown, marked as English and left-to-right.
        /// </summary>
        public string CombinedName
        {
            get
            {
                if (string.IsNullOrEmpty(this.NativeName) || this.NativeName == this.EnglishName)
                {
                    return string.Format("<span lang=\"en\" dir=\"ltr\">{0}</span>", EnglishName);
                }
                else
                {
                    // For example, NativeName "Deutsch", LangCode "de", IsRightToLeft false and
                    // EnglishName "German" give <span lang="de" dir="ltr">Deutsch</span> [German].
                    return String.Format("<span lang=\"{1}\" dir=\"{2}\">{0}</span> [{3}]",
                            this.NativeName, this.LangCode, this.Direction, this.EnglishName);
                }
            }
        }

        public bool IsRightToLeft { get; set; }
        /// <summary>
        /// Gives "rtl" when IsRightToLeft is set and "ltr" otherwise, so the dir attribute in
        /// CombinedName follows IsRightToLeft.
        /// </summary>
        public string Direction
        {
            get
            {
                if (this.IsRightToLeft == false)
                {
                    return "ltr";
                }
                else
                {
                    return "rtl";
                }
            }
        }
        
        /// <summary>
        /// Uses a plain substring test on XmlLang, so the marker may appear anywhere in the tag.
        /// </summary>
        public bool IsPseudo
        {
            get
            {
                return this.XmlLang.Contains("-x-pseudo");
            }
        }

        /// <summary>
        /// Uses the same substring test as IsPseudo, with a different marker.
        /// </summary>
        public bool IsMachineTranslation
        {
            get
            {
                return this.XmlLang.Contains("-x-mt");
            }
        }

        [StringLengthValidator(20)]
        public string Loc { get; set; }
        [StringLengthValidator(37)]
        public string Culture { get; set; }
        [StringLengthValidator(37)]
        public string UICulture { get; set; }
        [StringLengthValidator(8)]
        public string LangCode { get; set; }
        [StringLengthValidator(30)]
        public string XmlLang { get; set; }
        public string FlagFile { get; set; }
        public string FlagUrl { get; set; }
        public int FallbackId { get; set; }
        
        public LanguageState LanguageState { get; set; }
        /// <summary>
        /// True for both Active and SiteEnabled, so every site-enabled locale also counts as
        /// enabled.
        /// </summary>
        public bool Enabled
        {
            get
            {
                return (LanguageState.Active == this.LanguageState || LanguageState.SiteEnabled == this.LanguageState);
            }
        }
        /// <summary>
        /// Narrower than Enabled: an Active locale is enabled but not site-enabled.
        /// </summary>
        public bool SiteEnabled
        {
            get
            {
                return (LanguageState.SiteEnabled == this.LanguageState);
            }
        }
        public bool IsCustomCulture
        {
            get
            {
                return (LocaleData.LocaleCustomUnspecified == this.LCID);
            }
        }
        /// <summary>
        /// Builds a new LanguageTag from XmlLang on each read; nothing is cached.
        /// </summary>
        public LanguageTag Tag
        {
            get { return new LanguageTag(this.XmlLang); }
        }
        #endregion

        #region EqualityComparer

        /// <summary>
        /// Compares locales by Id alone, so two instances with different names or cultures but the
        /// same Id are equal.
        /// </summary>
        public class EqualityComparer : IEqualityComparer<LocaleData>
        {
            public bool Equals(LocaleData x, LocaleData y)
            {
                // The reference check also covers two nulls, which count as equal; a single null
                // counts as unequal.
                if (ReferenceEquals(x, y))
                    return true;

                if (x == null || y == null)
                    return false;

                return x.Id == y.Id;
            }

            public int GetHashCode(LocaleData obj)
            {
                // A null locale hashes to 0. Any other locale hashes by its Id, which matches
                // Equals.
                if (obj == null)
                    return 0;

                return obj.Id.GetHashCode();
            }
        }

        #endregion
    }
}
