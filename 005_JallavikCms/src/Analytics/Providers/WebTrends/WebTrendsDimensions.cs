/*
 * Maps a fixed set of analytics dimension names, exposed as read-only properties of IDimensions,
 * to the strings this provider uses for them. Every getter returns a constant: a readable
 * camel-case key, an opaque code string, or a null string. The class therefore holds no state,
 * needs no setup, and its properties may be read in any order. Each value reaches callers through
 * a conversion from string to Dimension, because no getter builds a Dimension itself. Editing a
 * string here changes the value that every caller of that property gets.
 */
using Jallavik.Cms.Interfaces.Analytics.Provider;

namespace Jallavik.Cms.Analytics.Providers.WebTrends
{
    /// <summary>
    /// The class has no fields and no constructor logic, so one instance behaves exactly like
    /// another, and its only contract is IDimensions. Each property's kind of result is fixed: a
    /// readable key, an opaque code, or null. No member reads another, so reordering the properties
    /// changes nothing.
    /// </summary>
    public class WebTrendsDimensions : IDimensions
    {
        /// <summary>
        /// A getter typed Dimension can return a string literal only because a conversion from
        /// string to Dimension is implicit. Every readable key and code in this class relies on
        /// that same conversion, so altering it affects all of them at once.
        /// </summary>
        public Dimension browser
        {
            get
            {
                return "browser";
            }
        }

        /// <summary>
        /// The cast to string makes a bare null go through the same string-to-Dimension conversion
        /// as the named entries. Without the cast, null would become a null Dimension reference
        /// directly, or fail to compile if Dimension were a value type. A caller receives whatever
        /// that conversion makes of a null string, and the same holds for every (string)null getter
        /// below.
        /// </summary>
        public Dimension browserVersion
        {
            get
            {
                return (string)null;
            }
        }

        /// <summary>
        /// Location entries use "geo"-prefixed keys: city and country here, and region further
        /// down. continent, subContinent, latitude and longitude give null instead.
        /// </summary>
        public Dimension city
        {
            get
            {
                return "geoCity";
            }
        }

        /// <summary>
        /// Property names and returned keys need not match. connectionSpeed maps to
        /// "connectionType", countOfVisits to "visitNumber", and screenColors to
        /// "monitorColorsDepth". When tracing where a key is used, search for the string rather
        /// than the property name.
        /// </summary>
        public Dimension connectionSpeed
        {
            get
            {
                return "connectionType";
            }
        }

        public Dimension continent
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension countOfVisits
        {
            get
            {
                return "visitNumber";
            }
        }

        public Dimension country
        {
            get
            {
                return "geoCountry";
            }
        }

        /// <summary>
        /// Among the time-based properties near the top, only date carries a key. day, hour, month,
        /// week and year all give null rather than a key of their own.
        /// </summary>
        public Dimension date
        {
            get
            {
                return "datetime";
            }
        }

        public Dimension day
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension daysSinceLastVisit
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension flashVersion
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension hostname
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension hour
        {
            get
            {
                return (string)null;
            }
        }

        /// <summary>
        /// javaEnabled and language return keys equal to their own names. javaScriptEnabled and
        /// javaScriptVersion, further down, give null even though javaEnabled has a key.
        /// </summary>
        public Dimension javaEnabled
        {
            get
            {
                return "javaEnabled";
            }
        }

        public Dimension language
        {
            get
            {
                return "language";
            }
        }

        public Dimension latitude
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension longitude
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension month
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension networkDomain
        {
            get
            {
                return (string)null;
            }
        }

        /// <summary>
        /// The "domain" key belongs to networkLocation, not networkDomain, which gives null just
        /// above. When renaming keys, don't assume the property with "domain" in its name holds the
        /// domain key.
        /// </summary>
        public Dimension networkLocation
        {
            get
            {
                return "domain";
            }
        }

        /// <summary>
        /// pageDepth and operatingSystem pass their own names through unchanged.
        /// operatingSystemVersion, right after them, gives null, the same pattern as browser and
        /// browserVersion at the top.
        /// </summary>
        public Dimension pageDepth
        {
            get
            {
                return "pageDepth";
            }
        }

        public Dimension operatingSystem
        {
            get
            {
                return "operatingSystem";
            }
        }

        public Dimension operatingSystemVersion
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension region
        {
            get
            {
                return "geoRegion";
            }
        }

        /// <summary>
        /// screenColors and screenResolution use "monitor" keys. screenResolutions and colorPalett,
        /// near the end, return opaque codes instead, so the similarly named entries are
        /// independent values.
        /// </summary>
        public Dimension screenColors
        {
            get
            {
                return "monitorColorsDepth";
            }
        }

        public Dimension screenResolution
        {
            get
            {
                return "monitorResolution";
            }
        }

        public Dimension subContinent
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension userDefinedValue
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension visitorType
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension week
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension year
        {
            get
            {
                return (string)null;
            }
        }

        /// <summary>
        /// Every entry from adContent through keyword gives null. None of the ad or campaign
        /// properties in this group has a readable key, whereas the campaign entries near the end
        /// return opaque codes.
        /// </summary>
        public Dimension adContent
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension adGroup
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension adSlot
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension adSlotPosition
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension campaign
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension keyword
        {
            get
            {
                return (string)null;
            }
        }

        /// <summary>
        /// medium and source both map into the referrer vocabulary: medium to "referrerType" and
        /// source to "referrer". referralPath, between them, gives null.
        /// </summary>
        public Dimension medium
        {
            get
            {
                return "referrerType";
            }
        }

        public Dimension referralPath
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension source
        {
            get
            {
                return "referrer";
            }
        }

        /// <summary>
        /// Path-like properties do not all map to path-like keys. exitPagePath gives "linkExit" and
        /// landingPagePath gives "entryPage", while previousPagePath and nextPagePath keep their
        /// own names.
        /// </summary>
        public Dimension exitPagePath
        {
            get
            {
                return "linkExit";
            }
        }

        public Dimension landingPagePath
        {
            get
            {
                return "entryPage";
            }
        }

        public Dimension previousPagePath
        {
            get
            {
                return "previousPagePath";
            }
        }

        public Dimension nextPagePath
        {
            get
            {
                return "nextPagePath";
            }
        }

        /// <summary>
        /// Unlike the readable keys around it, pagePath returns an opaque code, and pages further
        /// down returns the same code. The two properties therefore yield equal values, so check
        /// any change to one against the other.
        /// </summary>
        public Dimension pagePath
        {
            get
            {
                return "oOEWQj3sUo6";
            }
        }

        /// <summary>
        /// pageTitle maps to the short key "page". The pages property, further down, returns a code
        /// rather than this key.
        /// </summary>
        public Dimension pageTitle
        {
            get
            {
                return "page";
            }
        }

        /// <summary>
        /// affiliation and daysToTransaction give null. productCategory and productName, just
        /// below, carry "category" and "product", while productSku and transactionId give null
        /// again.
        /// </summary>
        public Dimension affiliation
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension daysToTransaction
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension productCategory
        {
            get
            {
                return "category";
            }
        }

        public Dimension productName
        {
            get
            {
                return "product";
            }
        }

        public Dimension productSku
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension transactionId
        {
            get
            {
                return (string)null;
            }
        }

        /// <summary>
        /// Of the search properties here, only searchKeyword has a key, "searchEngineKeyword".
        /// searchCategory, searchDestinationPage, searchKeywordRefinement, searchStartPage and
        /// searchUsed all give null, as do the searchEngine properties further down.
        /// </summary>
        public Dimension searchCategory
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension searchDestinationPage
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension searchKeyword
        {
            get
            {
                return "searchEngineKeyword";
            }
        }

        public Dimension searchKeywordRefinement
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension searchStartPage
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension searchUsed
        {
            get
            {
                return (string)null;
            }
        }

        /// <summary>
        /// Every property from timeVisit through homePage returns a key identical to its own name.
        /// For example, daysSinceLastPurchase returns "daysSinceLastPurchase", whereas
        /// daysSinceLastVisit near the top gives null.
        /// </summary>
        public Dimension timeVisit
        {
            get
            {
                return "timeVisit";
            }
        }

        public Dimension accountSummary
        {
            get
            {
                return "accountSummary";
            }
        }

        public Dimension browserHeight
        {
            get
            {
                return "browserHeight";
            }
        }

        public Dimension browserWidth
        {
            get
            {
                return "browserWidth";
            }
        }

        public Dimension browserType
        {
            get
            {
                return "browserType";
            }
        }

        public Dimension cookiesEnabled
        {
            get
            {
                return "cookiesEnabled";
            }
        }

        public Dimension customerLoyalty
        {
            get
            {
                return "customerLoyalty";
            }
        }

        public Dimension daysBeforeFirstPurchase
        {
            get
            {
                return "daysBeforeFirstPurchase";
            }
        }

        public Dimension daysSinceLastPurchase
        {
            get
            {
                return "daysSinceLastPurchase";
            }
        }

        public Dimension entryPageOriginal
        {
            get
            {
                return "entryPageOriginal";
            }
        }

        public Dimension geoDMA
        {
            get
            {
                return "geoDMA";
            }
        }

        public Dimension homePage
        {
            get
            {
                return "homePage";
            }
        }

        /// <summary>
        /// Every property from javaScriptEnabled through zip gives null. This long run covers the
        /// JavaScript, link, mobile, search engine, referring domain and location properties.
        /// </summary>
        public Dimension javaScriptEnabled
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension javaScriptVersion
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension linkCustom
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension linkDownload
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileAudioSupport
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileColorDepth
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileCookieSupport
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileDeviceName
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileDeviceNumberTransmit
        {
            get
            {
                return (string)null;
            }
        }

        /// <summary>
        /// None of the mobile properties in this run carries a key. Only mobileDevices and
        /// mobileBrowsers, near the end of the class, return codes.
        /// </summary>
        public Dimension mobileDRM
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileImageSupport
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileInformationServices
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileJavaVM
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileMailDecoration
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileManufacturer
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileMaxBookmarkUrlLength
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileMaxBrowserUrlLength
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileMaxMailUrlLength
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileNetProtocols
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileOS
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobilePushToTalk
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileScreenHeight
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileScreenWidth
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileScreenSize
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension mobileVideoSupport
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension pagesNotFound
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension pathLength
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension trackingCode
        {
            get
            {
                return (string)null;
            }
        }

        /// <summary>
        /// referringDomain and referringDomainOriginal give null, while WtReferringDomain further
        /// down returns a code. The properties are separate, so a caller that picks one gets a
        /// different result from the other.
        /// </summary>
        public Dimension referringDomain
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension referringDomainOriginal
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension returnFrequency
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension searchEngine
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension searchEngineNatural
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension searchEngineNaturalKeyword
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension searchEngineNaturalPageRank
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension searchEnginePaid
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension searchEnginePaidKeyword
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension siteSection
        {
            get
            {
                return (string)null;
            }
        }

        /// <summary>
        /// state gives null here, even though region has a key and CampaignsByStates and
        /// productsByStates return codes below.
        /// </summary>
        public Dimension state
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension surveybase
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension timezone
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension tntbase
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension topLevelDomain
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension video
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension videoPlayers
        {
            get
            {
                return (string)null;
            }
        }

        public Dimension zip
        {
            get
            {
                return (string)null;
            }
        }

        /// <summary>
        /// Every property from here through keyMetrics returns an opaque code rather than a
        /// readable key. Nothing in the class derives, checks or transforms these literals, so any
        /// change must be made character for character.
        /// </summary>
        public Dimension campaignsPurchaseConversionFunnel
        {
            get
            {
                return "iV7hyVIT6L5";
            }
        }

        /// <summary>
        /// WTCampaigns, DemandChannels, Partners and the marketing and creative entries each have
        /// their own code. The campaign property near the top gives null, so it is not
        /// interchangeable with these.
        /// </summary>
        public Dimension WTCampaigns
        {
            get
            {
                return "LiIe3JhBNj5";
            }
        }

        public Dimension DemandChannels
        {
            get
            {
                return "xV0LnYNBNj5";
            }
        }

        public Dimension Partners
        {
            get
            {
                return "JTG1mASBNj5";
            }
        }

        public Dimension MarketingPrograms
        {
            get
            {
                return "gjuXd5uBNj5";
            }
        }

        public Dimension MarketingActivities
        {
            get
            {
                return "h58CjAwBNj5";
            }
        }

        public Dimension CreativeTypes
        {
            get
            {
                return "uZK6QjyBNj5";
            }
        }

        public Dimension Creatives
        {
            get
            {
                return "WcTGeY1bNj5";
            }
        }

        public Dimension Offers
        {
            get
            {
                return "SaCgsY5bNj5";
            }
        }

        public Dimension Placements
        {
            get
            {
                return "sYutghAbNj5";
            }
        }

        /// <summary>
        /// CampaignIds, SameVisitCampaignIds and SameVisitCampaignNames are separate entries with
        /// distinct codes, so using one in place of another yields a different value despite the
        /// close names.
        /// </summary>
        public Dimension CampaignIds
        {
            get
            {
                return "RZ2YgglpHk5";
            }
        }

        public Dimension SameVisitCampaignIds
        {
            get
            {
                return "gMHM4BJ8AL5";
            }
        }

        public Dimension SameVisitCampaignNames
        {
            get
            {
                return "aK1I9lMxvL5";
            }
        }

        /// <summary>
        /// The CampaignsBy entries split campaigns by visitor type, buyer type, customer value,
        /// geography and time, with one code per split. The productsBy group further down repeats
        /// many of the same splits with codes of its own.
        /// </summary>
        public Dimension CampaignsByNewVsReturningVisitors
        {
            get
            {
                return "S3QEW2EbNj5";
            }
        }

        public Dimension CampaignsByNewAndRepeatBuyers
        {
            get
            {
                return "nFqWfVFbNj5";
            }
        }

        public Dimension CampaignsByCustomerValue
        {
            get
            {
                return "YiuRrwobNj5";
            }
        }

        public Dimension CampaignsByCountries
        {
            get
            {
                return "1NrplGIbNj5";
            }
        }

        public Dimension CampaignsByRegions
        {
            get
            {
                return "PnR8NTJbNj5";
            }
        }

        public Dimension CampaignsByStates
        {
            get
            {
                return "oQQi3NkbNj5";
            }
        }

        public Dimension CampaignsByMSA
        {
            get
            {
                return "wEkuukmbNj5";
            }
        }

        public Dimension CampaignsByDMA
        {
            get
            {
                return "l0KYiMnbNj5";
            }
        }

        public Dimension CampaignsByTime
        {
            get
            {
                return "eJydGGRbNj5";
            }
        }

        /// <summary>
        /// EmailCampaigns and EmailCampaignsConversionFunnel are separate from
        /// campaignsPurchaseConversionFunnel at the start of this run, and each has a distinct
        /// code.
        /// </summary>
        public Dimension EmailCampaigns
        {
            get
            {
                return "fclMhO8jSn5";
            }
        }

        public Dimension EmailCampaignsConversionFunnel
        {
            get
            {
                return "MqPRfK4Lun5";
            }
        }

        /// <summary>
        /// The three onsite ad codes share a long common tail and differ only in their leading
        /// characters, as do WtCountries, WtCities, mobileDevices, mobileBrowsers and WtBrowsers. A
        /// one-character slip in any of them still compiles and yields another entry's code.
        /// </summary>
        public Dimension OnsiteAdImpressions
        {
            get
            {
                return "39df19b6d9f2";
            }
        }

        public Dimension OnsiteAdCclickthroughs
        {
            get
            {
                return "41df19b6d9f2";
            }
        }

        public Dimension OnsiteAdClickthroughRates
        {
            get
            {
                return "40df19b6d9f2";
            }
        }

        /// <summary>
        /// ReferringSite, WtReferringDomain and ReferringPage have distinct codes.
        /// WtReferringDomain carries a value, unlike referringDomain in the null run above.
        /// </summary>
        public Dimension ReferringSite
        {
            get
            {
                return "92b64724c3ce";
            }
        }

        public Dimension WtReferringDomain
        {
            get
            {
                return "6358f2760d94";
            }
        }

        public Dimension ReferringPage
        {
            get
            {
                return "2ec502461d94";
            }
        }

        public Dimension InitialReferrers
        {
            get
            {
                return "Hbir4KwcNj5";
            }
        }

        /// <summary>
        /// The MostRecent entries come in All, Paid and Organic triples for engines and phrases,
        /// each with its own code. InitialSearchEngines and InitialReferrers are separate again.
        /// </summary>
        public Dimension MostRecentSearchEnginesAll
        {
            get
            {
                return "SeeVwIYcNj5";
            }
        }

        public Dimension MostRecentSearchEnginesPaid
        {
            get
            {
                return "rCcFTt1DNj5";
            }
        }

        public Dimension MostRecentSearchEnginesOrganic
        {
            get
            {
                return "erTHBg4DNj5";
            }
        }

        public Dimension MostRecentSearchPhrasesAll
        {
            get
            {
                return "r70OfHiRYk5";
            }
        }

        public Dimension MostRecentSearchPhrasesPaid
        {
            get
            {
                return "zBAhN9JRYk5";
            }
        }

        public Dimension MostRecentSearchPhrasesOrganic
        {
            get
            {
                return "sNlAnkJRYk5";
            }
        }

        public Dimension InitialSearchEngines
        {
            get
            {
                return "uK4gTGvcNj5";
            }
        }

        /// <summary>
        /// Callers get codes from SearchPhrases and SearchKeywords but a readable key from
        /// searchKeyword near the top, so the similar names do not give similar values.
        /// </summary>
        public Dimension SearchPhrases
        {
            get
            {
                return "50ee06302a55";
            }
        }

        public Dimension SearchKeywords
        {
            get
            {
                return "8ae4a596eb89";
            }
        }

        public Dimension TopVisitors
        {
            get
            {
                return "4fd174a15bc6";
            }
        }

        /// <summary>
        /// NewVsReturningVisitors, CustomerValue, CustomersAndNonCustomers and NewAndRepeatBuyers
        /// stand alone here. The same ideas also appear as splits in the campaign and product
        /// groups, each with a separate code.
        /// </summary>
        public Dimension NewVsReturningVisitors
        {
            get
            {
                return "d48vpCMcNj5";
            }
        }

        public Dimension CustomerValue
        {
            get
            {
                return "PiFcjTQcNj5";
            }
        }

        public Dimension DomainNames
        {
            get
            {
                return "bb43ad029cae";
            }
        }

        /// <summary>
        /// The geography entries here return codes, while city, country and region near the top
        /// return readable keys. WtCountries and WtCities therefore differ from country and city,
        /// and DesignatedMarketingAreas differs from geoDMA.
        /// </summary>
        public Dimension GeographyDrilldown
        {
            get
            {
                return "nxKfV54n7l5";
            }
        }

        public Dimension WtCountries
        {
            get
            {
                return "43df19b6d9f2";
            }
        }

        public Dimension WtCities
        {
            get
            {
                return "42df19b6d9f2";
            }
        }

        public Dimension DesignatedMarketingAreas
        {
            get
            {
                return "gwxlq54n7l5";
            }
        }

        public Dimension MetropolitanStatisticalAreas
        {
            get
            {
                return "dLxRX44n7l5";
            }
        }

        public Dimension PrimaryMetropolitanStatisticalAreas
        {
            get
            {
                return "jZk5T54n7l5";
            }
        }

        /// <summary>
        /// AreaCodes and DesignatedMarketingAreas differ in one leading character only. Confusing
        /// them when editing produces a different code that still compiles.
        /// </summary>
        public Dimension AreaCodes
        {
            get
            {
                return "hwxlq54n7l5";
            }
        }

        public Dimension CustomersAndNonCustomers
        {
            get
            {
                return "8HRpBJocNj5";
            }
        }

        public Dimension NewAndRepeatBuyers
        {
            get
            {
                return "r5Z592ncNj5";
            }
        }

        /// <summary>
        /// WtProducts, ProductCategories and ProductSubCategories return codes, unlike productName
        /// and productCategory above, which return readable keys.
        /// </summary>
        public Dimension WtProducts
        {
            get
            {
                return "Ltblnr0CNj5";
            }
        }

        public Dimension ProductCategories
        {
            get
            {
                return "qsW4EJVCNj5";
            }
        }

        public Dimension ProductSubCategories
        {
            get
            {
                return "TmmgbvwCNj5";
            }
        }

        public Dimension ProductsBySuppliers
        {
            get
            {
                return "GTDpjIiCNj5";
            }
        }

        public Dimension ProductsByManufacturers
        {
            get
            {
                return "d6DI9qjCNj5";
            }
        }

        /// <summary>
        /// ProductSkus has a code, while productSku near the top gives null, so the singular and
        /// plural names behave differently.
        /// </summary>
        public Dimension ProductSkus
        {
            get
            {
                return "NdvidVzF1K5";
            }
        }

        /// <summary>
        /// The productsBy properties begin with a lower-case letter, while their CampaignsBy
        /// counterparts are capitalised. Callers must match the case exactly, and each of these has
        /// its own code.
        /// </summary>
        public Dimension productsByDemandChannels
        {
            get
            {
                return "ABBLlBYCNj5";
            }
        }

        public Dimension productsByPartners
        {
            get
            {
                return "JerAQ4zCNj5";
            }
        }

        public Dimension productsByMarketingPrograms
        {
            get
            {
                return "ki26hm1cNj5";
            }
        }

        public Dimension productsByMarketingActivities
        {
            get
            {
                return "Mn2trX3cNj5";
            }
        }

        public Dimension productsByCreativeTypes
        {
            get
            {
                return "JmNg5D6cNj5";
            }
        }

        public Dimension productsByCreatives
        {
            get
            {
                return "H1alNd9cNj5";
            }
        }

        public Dimension productsByOffers
        {
            get
            {
                return "dVsXdmAcNj5";
            }
        }

        public Dimension productsBySearchEngines
        {
            get
            {
                return "pnPvOqacNj5";
            }
        }

        public Dimension productsByNewVsReturningVisitors
        {
            get
            {
                return "bsKi8Z4CNj5";
            }
        }

        public Dimension productsByNewAndRepeatBuyers
        {
            get
            {
                return "l1i29H7CNj5";
            }
        }

        public Dimension productsByCountries
        {
            get
            {
                return "40NtCpbCNj5";
            }
        }

        public Dimension productsByRegions
        {
            get
            {
                return "rMCT9VDCNj5";
            }
        }

        public Dimension productsByStates
        {
            get
            {
                return "8cfj9DeCNj5";
            }
        }

        public Dimension productsByMSA
        {
            get
            {
                return "VzVv4iGCNj5";
            }
        }

        public Dimension productsByDMA
        {
            get
            {
                return "zOUzv9hCNj5";
            }
        }

        /// <summary>
        /// The sales cycle entries run from newBuyerSalesCycle through its by-product, by-category
        /// and by-campaign splits, then salesCycle with two splits, with TimeBetweenPurchases among
        /// them. Each code is distinct, so a caller must pick the exact split.
        /// </summary>
        public Dimension newBuyerSalesCycle
        {
            get
            {
                return "pxKfV54n7l5";
            }
        }

        public Dimension newBuyerSalesCycleByProduct
        {
            get
            {
                return "qxKfV54n7l5";
            }
        }

        public Dimension newBuyerSalesCycleByProductCategory
        {
            get
            {
                return "nMKL354n7l5";
            }
        }

        public Dimension newBuyerSalesCycleByCampaign
        {
            get
            {
                return "mMKL354n7l5";
            }
        }

        public Dimension salesCycle
        {
            get
            {
                return "9sjYHw5tEL5";
            }
        }

        public Dimension salesCycleByProduct
        {
            get
            {
                return "9KQ48A7tEL5";
            }
        }

        public Dimension salesCycleByProductCategory
        {
            get
            {
                return "gHnBQV7tEL5";
            }
        }

        public Dimension TimeBetweenPurchases
        {
            get
            {
                return "rxKfV54n7l5";
            }
        }

        /// <summary>
        /// The rss, media and ria entries and consumerGeneratedMedia return codes. The video and
        /// videoPlayers properties in the null run give null.
        /// </summary>
        public Dimension rssSubscriptionsSummary
        {
            get
            {
                return "23e9NcFJ396";
            }
        }

        public Dimension rssFeedUsage
        {
            get
            {
                return "G7t2fMWTv86";
            }
        }

        public Dimension geographyByRSSFeeds
        {
            get
            {
                return "ebLJu5vtv86";
            }
        }

        public Dimension mediaTypeSummary
        {
            get
            {
                return "NRnvk1CWv86";
            }
        }

        public Dimension mediaUsage
        {
            get
            {
                return "nBmnstsUv86";
            }
        }

        public Dimension riaContentUsage
        {
            get
            {
                return "ISV6ohXUv86";
            }
        }

        public Dimension riaFeatureUsage
        {
            get
            {
                return "rLgZuLNuv86";
            }
        }

        public Dimension consumerGeneratedMedia
        {
            get
            {
                return "Pb3raYcUv86";
            }
        }

        /// <summary>
        /// testVariantPurchaseConversionFunnel is a third funnel entry, alongside the campaign and
        /// email funnels, with its own code.
        /// </summary>
        public Dimension testVariantPurchaseConversionFunnel
        {
            get
            {
                return "atPjSTUVv86";
            }
        }

        /// <summary>
        /// pages returns exactly the code that pagePath returns, so the two properties give equal
        /// values. Weigh any change meant for one against the other.
        /// </summary>
        public Dimension pages
        {
            get
            {
                return "oOEWQj3sUo6";
            }
        }

        /// <summary>
        /// contentGroups, contentGroupsAndSubGroups and contentGroupDuration each have a separate
        /// code. contentGroups' code differs in style from the two after it.
        /// </summary>
        public Dimension contentGroups
        {
            get
            {
                return "fd33ef1a1e00";
            }
        }

        public Dimension contentGroupsAndSubGroups
        {
            get
            {
                return "kMKL354n7l5";
            }
        }

        public Dimension contentGroupDuration
        {
            get
            {
                return "jMKL354n7l5";
            }
        }

        /// <summary>
        /// entryPages and exitPages return codes, while landingPagePath and exitPagePath near the
        /// top return the readable keys "entryPage" and "linkExit". singlePageVisits has no
        /// readable counterpart in this class.
        /// </summary>
        public Dimension entryPages
        {
            get
            {
                return "3cc101b982d7";
            }
        }

        public Dimension exitPages
        {
            get
            {
                return "430982003855";
            }
        }

        public Dimension singlePageVisits
        {
            get
            {
                return "82b447d2ae34";
            }
        }

        /// <summary>
        /// WtBrowsers and browsersByVersion differ only in their last character, so they can be
        /// told apart only by the full string. browser near the top returns a readable key instead.
        /// </summary>
        public Dimension WtBrowsers
        {
            get
            {
                return "95df19b6d9f2";
            }
        }

        public Dimension browsersByVersion
        {
            get
            {
                return "95df19b6d9f3";
            }
        }

        public Dimension spiders
        {
            get
            {
                return "7cebb5715501";
            }
        }

        public Dimension WtPlatforms
        {
            get
            {
                return "b0b16301e6c7";
            }
        }

        /// <summary>
        /// WtLanguages, screenResolutions, colorPalett, javaSupport and javascriptSupport return
        /// codes. language, screenResolution, screenColors and javaEnabled near the top return
        /// readable keys, and javaScriptEnabled gives null.
        /// </summary>
        public Dimension WtLanguages
        {
            get
            {
                return "gnkDz44n7l5";
            }
        }

        public Dimension screenResolutions
        {
            get
            {
                return "hnkDz44n7l5";
            }
        }

        public Dimension colorPalett
        {
            get
            {
                return "kZk5T54n7l5";
            }
        }

        public Dimension javaSupport
        {
            get
            {
                return "mZk5T54n7l5";
            }
        }

        public Dimension javascriptSupport
        {
            get
            {
                return "lZk5T54n7l5";
            }
        }

        /// <summary>
        /// wtJavascripVersions has a code, while javaScriptVersion in the null run gives null.
        /// </summary>
        public Dimension wtJavascripVersions
        {
            get
            {
                return "oxKfV54n7l5";
            }
        }

        public Dimension thirdPartyCookieSupport
        {
            get
            {
                return "inkDz44n7l5";
            }
        }

        /// <summary>
        /// gmtOffsets has a code, while timezone in the null run gives null. ieConnectionType's
        /// code is separate from the readable key returned by connectionSpeed.
        /// </summary>
        public Dimension gmtOffsets
        {
            get
            {
                return "eLxRX44n7l5";
            }
        }

        public Dimension ieConnectionType
        {
            get
            {
                return "EoG08S4ol16";
            }
        }

        /// <summary>
        /// mobileDevices and mobileBrowsers return codes, unlike mobileDeviceName and the other
        /// mobile properties in the null run.
        /// </summary>
        public Dimension mobileDevices
        {
            get
            {
                return "44df19b6d9f2";
            }
        }

        public Dimension mobileBrowsers
        {
            get
            {
                return "45df19b6d9f2";
            }
        }

        /// <summary>
        /// browsingHours has a code, while hour near the top gives null.
        /// </summary>
        public Dimension browsingHours
        {
            get
            {
                return "jnkDz44n7l5";
            }
        }

        /// <summary>
        /// keyMetrics holds the last opaque code in the class.
        /// </summary>
        public Dimension keyMetrics
        {
            get
            {
                return "VCjJhvO2mL5";
            }
        }

        /// <summary>
        /// measures ends the class with a readable key equal to its property name, like the run
        /// from timeVisit to homePage.
        /// </summary>
        public Dimension measures
        {
            get
            {
                return "measures";
            }
        }
    }
}
