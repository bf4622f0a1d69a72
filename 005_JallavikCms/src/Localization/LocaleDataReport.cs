using System;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.Localization
{
    /// <summary>
    /// Locale Report
    /// </summary>
    public class LocaleDataReport
    {
        #region Enums

        /// <summary>
        /// Report Type
        /// </summary>
        public enum ReportType
        {
            /// <summary>
            /// The given locale is the same as on the system.
            /// </summary>
            Same,

            /// <summary>
            /// The given locale is different from on the system.
            /// </summary>
            Different,

            /// <summary>
            /// The given locale contains system definitions that are not on the system.
            /// </summary>
            SystemCulture,

            /// <summary>
            /// The given culture is not a system supported culture.
            /// </summary>
            NotSystemCulture
        }
        #endregion
        #region members

        private LocaleData data;

        #endregion

        #region CTOR

        /// <summary>
        /// Initializes a new instance of the <see cref="LocaleDataReport" /> class.
        /// </summary>
        /// <param name="data">The data.</param>
        public LocaleDataReport(LocaleData data)
            : this(ReportType.Same, data)
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="LocaleDataReport" /> class.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <param name="data">The data.</param>
        public LocaleDataReport(ReportType type, LocaleData data)
        {
            Type = type;
            this.data = data;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets the data.
        /// </summary>
        /// <value>
        /// The data.
        /// </value>
        public LocaleData Data
        {
            get { return data; }
        }

        /// <summary>
        /// Gets the type.
        /// </summary>
        public ReportType Type
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether [different culture].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [different culture]; otherwise, <c>false</c>.
        /// </value>
        public bool DifferentCulture
        {
            get;
            set;
        }

        /// <summary>
        /// Gets a value indicating whether [different english name].
        /// </summary>
        public bool DifferentEnglishName
        {
            get;
            set;
        }
        
        /// <summary>
        /// Gets a value indicating whether [different fallback id].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [different fallback id]; otherwise, <c>false</c>.
        /// </value>
        public bool DifferentFallbackId
        {
            get;
            set;
        }

        /// <summary>
        /// Gets a value indicating whether [different direction].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [different direction]; otherwise, <c>false</c>.
        /// </value>
        public bool DifferentDirection
        {
            get;
            set;
        }

        /// <summary>
        /// Gets a value indicating whether [different LCID].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [different LCID]; otherwise, <c>false</c>.
        /// </value>
        public bool DifferentLCID
        {
            get;
            set;
        }

        /// <summary>
        /// Gets a value indicating whether [different native name].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [different native name]; otherwise, <c>false</c>.
        /// </value>
        public bool DifferentNativeName
        {
            get;
            set;
        }
        /// <summary>
        /// Gets a value indicating whether [different UI culture].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [different UI culture]; otherwise, <c>false</c>.
        /// </value>
        public bool DifferentUICulture
        {
            get;
            set;
        }

        #endregion

        /// <summary>
        /// Compares different lists of LocaleData and construct lists of reports to describe the differences.
        /// </summary>
        /// <param name="cmsList">This is the list of LocaleData that will be compared.</param>
        /// <param name="systemList">This is the list of LocaleData that are the reference for the comparison.</param>
        /// <returns>Returns a list of LocaleDataReport that describe the differences between the two list of LocaleData.</returns>
        public static List<LocaleDataReport> CompareLocaleLists(List<LocaleData> cmsList, List<LocaleData> systemList)
        {
            var report = new List<LocaleDataReport>();
            var comparer = new LocaleData.EqualityComparer();
            // Holds the system entries that the comparer finds nowhere in cmsList. Only the 3082
            // branch below removes anything from it later. Whatever is left is appended at the end
            // of the report as SystemCulture.
            var systemCultures = (from s in systemList.Except(cmsList, comparer) select s).ToList();
            bool shouldswapjapan = false; 

            foreach (var data in cmsList)
            {
                // The report lists site languages in cmsList order, followed by the leftover
                // system cultures. The one-argument constructor starts each entry as Same.
                LocaleDataReport localeData = new LocaleDataReport(data);
                report.Add(localeData);
                var achievedLocaleData = systemList.Find(d => d.Id == data.Id);

                if(achievedLocaleData == null)
                {
                    // This type is set before the fallback lookups and is not cleared by them. A
                    // match found by Culture or LCID keeps NotSystemCulture unless a field differs
                    // (then Different) or the 3082 branch sets Same.
                    localeData.Type = ReportType.NotSystemCulture;
                    if (data.IsCustomCulture)
                    {
                        achievedLocaleData = systemList.Find(d => d.Culture == data.Culture);
                    }
                    else
                    {
                        achievedLocaleData = systemList.Find(d => d.LCID == data.LCID);

                        if (1034 == data.LCID && achievedLocaleData == null)
                        {
                            // Per the comment below, 1034 is matched to the system's 3082 entry
                            // when no 1034 entry exists. Because 1034 != 3082, DifferentLCID is
                            // then true, so the Same set here is replaced by Different further
                            // down.
                            achievedLocaleData = systemList.Find(d => d.LCID == 3082);
                            if(achievedLocaleData != null)
                            {
                                //Special case for Spanish (traditional sort mapped to modern sort).
                                localeData.Type = ReportType.Same;
                                // This entry now stands in for a site language, so it is taken out
                                // and not reported again as SystemCulture.
                                systemCultures.Remove(achievedLocaleData);
                                // The flag delays the FallbackId rewrite until every entry is
                                // processed. That way fallback ids copied from the system below
                                // are also rewritten.
                                shouldswapjapan = true;
                                
                            }
                        }
                    }
                }

                // When no match is found, all Different flags stay false and the entry's data is
                // left untouched.
                if (achievedLocaleData != null)
                {
                    localeData.DifferentCulture = data.Culture != achievedLocaleData.Culture;
                    localeData.DifferentEnglishName = data.EnglishName != achievedLocaleData.EnglishName;
                    localeData.DifferentFallbackId = !(data.FallbackId == achievedLocaleData.FallbackId);
                    localeData.DifferentDirection = !(data.IsRightToLeft == achievedLocaleData.IsRightToLeft);
                    localeData.DifferentLCID = !(data.LCID == achievedLocaleData.LCID);
                    localeData.DifferentNativeName = data.NativeName != achievedLocaleData.NativeName;
                    localeData.DifferentUICulture = data.UICulture != achievedLocaleData.UICulture;
                    
                    if (localeData.DifferentCulture
                        || localeData.DifferentEnglishName
                        || localeData.DifferentFallbackId
                        || localeData.DifferentDirection
                        || localeData.DifferentLCID
                        || localeData.DifferentNativeName
                        || localeData.DifferentUICulture)
                    {
                        // Any single differing field makes the type Different. This overrides both
                        // Same and NotSystemCulture.
                        localeData.Type = ReportType.Different;
                    }


                    //re-populate the data that doesn't exist on data and comes from the achievedLocaleData
                    if (data.Enabled)
                    {
                        // For an enabled language, only null or empty values are taken from the
                        // system. Values the site already has are kept, and IsRightToLeft is never
                        // copied.
                        if(string.IsNullOrEmpty(data.Culture))
                        {
                            data.Culture = achievedLocaleData.Culture;
                        }

                        if(string.IsNullOrEmpty(data.EnglishName))
                        {
                            data.EnglishName = achievedLocaleData.EnglishName;
                        }

                        // FallbackId is copied only together with LCID, so an entry never ends up
                        // with a system LCID next to its own old fallback. An LCID of zero or
                        // below counts as missing.
                        if(data.LCID <= 0)
                        {
                            data.LCID = achievedLocaleData.LCID;
                            data.FallbackId = achievedLocaleData.FallbackId;
                        }
                        
                        if(string.IsNullOrEmpty(data.Loc))
                        {
                            data.Loc = achievedLocaleData.Loc;
                        }

                        if(string.IsNullOrEmpty(data.NativeName))
                        {
                            data.NativeName = achievedLocaleData.NativeName;
                        }

                        if(string.IsNullOrEmpty(data.UICulture))
                        {
                            data.UICulture = achievedLocaleData.UICulture;
                        }

                        if (string.IsNullOrEmpty(data.XmlLang))
                        {
                            data.XmlLang = achievedLocaleData.XmlLang;
                        }

                        if (string.IsNullOrEmpty(data.LangCode))
                        {
                            data.LangCode = achievedLocaleData.LangCode;
                        }
                    }
                    else
                    {
                        // For a disabled language, every field is overwritten with the system
                        // values, whether or not it was set. In the 3082 case this also sets LCID
                        // to 3082 and FallbackId to the system's value.
                        data.Culture = achievedLocaleData.Culture;
                        data.EnglishName = achievedLocaleData.EnglishName;
                        data.FallbackId = achievedLocaleData.FallbackId;
                        data.IsRightToLeft = achievedLocaleData.IsRightToLeft;
                        data.LCID = achievedLocaleData.LCID;
                        data.Loc = achievedLocaleData.Loc;
                        data.NativeName = achievedLocaleData.NativeName;
                        data.UICulture = achievedLocaleData.UICulture;
                        data.LangCode = achievedLocaleData.LangCode;
                        data.XmlLang = achievedLocaleData.XmlLang;
                    }
                }
            }

            if(shouldswapjapan)
            {
                // This runs over the whole cmsList, not just the entries that matched. Any
                // FallbackId of 3082, from the site or copied from the system, becomes 1034.
                cmsList.ForEach(data =>
                    {
                        data.FallbackId = (3082 == data.FallbackId) ? 1034 : data.FallbackId;
                    });
            }
            

            //Research the system cultures not in the list
            systemCultures.ForEach(data => report.Add(new LocaleDataReport(ReportType.SystemCulture, data)));
            // Each LocaleDataReport holds a reference to the same LocaleData object as cmsList or
            // systemList, not a copy.
            return report;
        }
    }
}
