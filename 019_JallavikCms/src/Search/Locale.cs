using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Handles the localization context.
    /// </summary>
    [Serializable]
    [DataContract]
    public class Locale
    {
        /// <summary>
        /// Starting from a language identifier, returns a locale with its id and code.
        /// </summary>
        /// <param name="languageId">The language id (content language).</param>
        /// <returns>A locale object, containing the languageId and language code.</returns>
        public static Locale Create(int languageId)
        {
            // Resolves the code before returning, so an unknown id throws here and no Locale is
            // returned.
            Locale locale = new Locale();
            locale.ID = languageId;
            locale.Code = Get(languageId);
            return locale;
        }

        /// <summary>
        /// Default locale retrieved from context.
        /// </summary>
        public static Locale Default
        {
            get
            {
                // Each call builds the default from the current request's content language.
                var requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                var contentLanguage = requestInfo.ContentLanguage;

                // A content language of zero or less is treated as unset and falls back to the
                // default content language.
                if( contentLanguage > 0)
                {
                    return Locale.Create( contentLanguage );
                }
                return Locale.Create(requestInfo.DefaultContentLanguage); // e.g. en-us
            }
        }

        /// <summary>
        /// Gets or sets the locale ID.
        /// </summary>
        /// <value>
        /// The ID.
        /// </value>
        [DataMember]
		public int ID { get; private set; }

        /// <summary>
        /// Gets or sets the locale code.
        /// </summary>
        /// <value>
        /// The code.
        /// </value>
        [DataMember]
		public string Code { get; private set; }

		private static string Get(int languageId)
        {
            string code = null;

			// Looks the id up through the locale manager for the current request.
			Jallavik.Cms.Localization.LocaleData localeData = ObjectFactory.GetLocaleManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation()).GetItem(languageId);
            if (localeData != null)
                code = localeData.XmlLang;

            // If we don't have a code, then we can't tell the orchestrator what language to get
            // results for, nor can we tell it what language to use for stopwords, or the stemming language, etc.
            // Without the code, the orchestrator will assume that a default locale has yet to be
            // set and will probably throw an exception telling us the locale is null.
            if (string.IsNullOrEmpty(code))
            {
                throw new ArgumentException("Unrecognized language ID: " + languageId);
            }

			// Codes are lower-cased, so for example "EN-US" is returned as "en-us".
			return code.ToLower();
        }
    }
}
