/*
 * Supplies a fixed catalogue of dimension values for one analytics provider by implementing the
 * shared IDimensions contract, so code written against that interface can ask for, say, the city
 * dimension without knowing this provider's spelling. Each getter either returns a string literal,
 * which becomes a Dimension through a conversion from string, or a null string passed through that
 * same conversion. The class has no fields, constructor or shared state, so instances are
 * interchangeable and the getters can be called in any order and any number of times. Nothing here
 * validates, caches or transforms the names; what happens to them depends on the conversion and on
 * the code that consumes the Dimension.
 */
namespace Jallavik.Cms.Analytics.Providers.Google
{
    /// <summary>
    /// Because the class is not abstract, each member IDimensions declares without a body must
    /// appear here. That includes the getters that return null. Removing any of them, or renaming
    /// one, leaves an interface member unimplemented and the build fails. Adding a member to the
    /// interface likewise forces a matching getter here before the project compiles again.
    /// </summary>
    public class GoogleDimensions : Interfaces.Analytics.Provider.IDimensions
    {
        /// <summary>
        /// Returning a string where a Dimension is declared only compiles because a conversion from
        /// string to Dimension exists. That conversion runs on every call, since no field holds the
        /// result. Each string-backed entry returns text identical to its property name, casing
        /// included: browser returns "browser" and browserVersion returns "browserVersion".
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension browser { get { return "browser"; } }
        /// <summary>
        /// A refactoring rename changes the identifier but not the literal inside the getter. If
        /// the one-to-one match between name and text matters to a caller, rename both together;
        /// otherwise the property name and the value it produces drift apart silently.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension browserVersion { get { return "browserVersion"; } }
        public Interfaces.Analytics.Provider.Dimension city { get { return "city"; } }
        public Interfaces.Analytics.Provider.Dimension connectionSpeed { get { return "connectionSpeed"; } }
        public Interfaces.Analytics.Provider.Dimension continent { get { return "continent"; } }
        public Interfaces.Analytics.Provider.Dimension countOfVisits { get { return "countOfVisits"; } }
        public Interfaces.Analytics.Provider.Dimension country { get { return "country"; } }
        /// <summary>
        /// The time entries from date through year are separate values, one per granularity: date,
        /// day, hour, month, week and year. No getter combines them, so a caller that wants, for
        /// example, month within year asks for month and year as two distinct Dimensions.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension date { get { return "date"; } }
        public Interfaces.Analytics.Provider.Dimension day { get { return "day"; } }
        /// <summary>
        /// daysSinceLastVisit and countOfVisits are plain names like the rest. Any numeric meaning
        /// belongs to whatever consumes them; this class only supplies the label text, so
        /// "daysSinceLastVisit" is returned unchanged whatever the visit history.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension daysSinceLastVisit { get { return "daysSinceLastVisit"; } }
        public Interfaces.Analytics.Provider.Dimension flashVersion { get { return "flashVersion"; } }
        public Interfaces.Analytics.Provider.Dimension hostname { get { return "hostname"; } }
        public Interfaces.Analytics.Provider.Dimension hour { get { return "hour"; } }
        public Interfaces.Analytics.Provider.Dimension javaEnabled { get { return "javaEnabled"; } }
        public Interfaces.Analytics.Provider.Dimension language { get { return "language"; } }
        /// <summary>
        /// latitude and longitude are two independent members with no paired getter. A caller
        /// needing a coordinate must request both and combine the results itself.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension latitude { get { return "latitude"; } }
        public Interfaces.Analytics.Provider.Dimension longitude { get { return "longitude"; } }
        public Interfaces.Analytics.Provider.Dimension month { get { return "month"; } }
        public Interfaces.Analytics.Provider.Dimension networkDomain { get { return "networkDomain"; } }
        public Interfaces.Analytics.Provider.Dimension networkLocation { get { return "networkLocation"; } }
        /// <summary>
        /// Declaration order carries no meaning, because members are reached by name through the
        /// interface. pageDepth sitting between networkLocation and operatingSystem, out of
        /// alphabetical order, has no effect on any result.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension pageDepth { get { return "pageDepth"; } }
        public Interfaces.Analytics.Provider.Dimension operatingSystem { get { return "operatingSystem"; } }
        public Interfaces.Analytics.Provider.Dimension operatingSystemVersion { get { return "operatingSystemVersion"; } }
        public Interfaces.Analytics.Provider.Dimension region { get { return "region"; } }
        public Interfaces.Analytics.Provider.Dimension screenColors { get { return "screenColors"; } }
        public Interfaces.Analytics.Provider.Dimension screenResolution { get { return "screenResolution"; } }
        public Interfaces.Analytics.Provider.Dimension subContinent { get { return "subContinent"; } }
        /// <summary>
        /// userDefinedValue is a single slot with no index or parameter. Every call returns the
        /// same "userDefinedValue" text, so distinguishing several custom values is not possible
        /// through this member.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension userDefinedValue { get { return "userDefinedValue"; } }
        public Interfaces.Analytics.Provider.Dimension visitorType { get { return "visitorType"; } }
        public Interfaces.Analytics.Provider.Dimension week { get { return "week"; } }
        public Interfaces.Analytics.Provider.Dimension year { get { return "year"; } }

        /// <summary>
        /// The entries from adContent through source form the string-backed traffic-source group.
        /// Like the visitor group above, each returns its own name verbatim, for instance campaign
        /// returns "campaign".
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension adContent { get { return "adContent"; } }
        public Interfaces.Analytics.Provider.Dimension adGroup { get { return "adGroup"; } }
        public Interfaces.Analytics.Provider.Dimension adSlot { get { return "adSlot"; } }
        public Interfaces.Analytics.Provider.Dimension adSlotPosition { get { return "adSlotPosition"; } }
        public Interfaces.Analytics.Provider.Dimension campaign { get { return "campaign"; } }
        public Interfaces.Analytics.Provider.Dimension keyword { get { return "keyword"; } }
        public Interfaces.Analytics.Provider.Dimension medium { get { return "medium"; } }
        /// <summary>
        /// referralPath has text, while the similarly named referringDomain,
        /// referringDomainOriginal, ReferringSite and ReferringPage further down all return null.
        /// Swapping one for another changes whether the caller receives a named dimension or the
        /// null conversion.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension referralPath { get { return "referralPath"; } }
        public Interfaces.Analytics.Provider.Dimension source { get { return "source"; } }

        /// <summary>
        /// The page-path group runs from exitPagePath to pageTitle. exitPagePath, landingPagePath,
        /// previousPagePath, nextPagePath and pagePath are five separate values; the similarly
        /// named exitPages and entryPages near the end are different members and return null.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension exitPagePath { get { return "exitPagePath"; } }
        public Interfaces.Analytics.Provider.Dimension landingPagePath { get { return "landingPagePath"; } }
        public Interfaces.Analytics.Provider.Dimension previousPagePath { get { return "previousPagePath"; } }
        public Interfaces.Analytics.Provider.Dimension nextPagePath { get { return "nextPagePath"; } }
        public Interfaces.Analytics.Provider.Dimension pagePath { get { return "pagePath"; } }
        /// <summary>
        /// pageTitle and pagePath carry text, whereas pages, lower down, returns null. The three
        /// names are close enough to be mixed up when editing, and doing so changes the result from
        /// a name to null.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension pageTitle { get { return "pageTitle"; } }

        /// <summary>
        /// The transaction group spans affiliation to transactionId, and each entry returns its own
        /// name. daysToTransaction is string-backed, unlike daysBeforeFirstPurchase and
        /// daysSinceLastPurchase, which return null.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension affiliation { get { return "affiliation"; } }
        public Interfaces.Analytics.Provider.Dimension daysToTransaction { get { return "daysToTransaction"; } }
        /// <summary>
        /// productCategory and productSku are singular and string-backed. ProductCategories,
        /// ProductSubCategories and ProductSkus, declared further down with a capital P and plural
        /// form, are distinct members that return null; C# member names are case-sensitive, so
        /// these never collide.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productCategory { get { return "productCategory"; } }
        public Interfaces.Analytics.Provider.Dimension productName { get { return "productName"; } }
        public Interfaces.Analytics.Provider.Dimension productSku { get { return "productSku"; } }
        public Interfaces.Analytics.Provider.Dimension transactionId { get { return "transactionId"; } }

        /// <summary>
        /// The site-search group from searchCategory to searchUsed is the last string-backed block.
        /// Every member after searchUsed returns null.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension searchCategory { get { return "searchCategory"; } }
        public Interfaces.Analytics.Provider.Dimension searchDestinationPage { get { return "searchDestinationPage"; } }
        /// <summary>
        /// searchKeyword returns "searchKeyword", but SearchKeywords, declared later, returns null.
        /// The two differ only in capitalisation and a trailing s, so picking the wrong one
        /// produces the null conversion instead of a name.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension searchKeyword { get { return "searchKeyword"; } }
        public Interfaces.Analytics.Provider.Dimension searchKeywordRefinement { get { return "searchKeywordRefinement"; } }
        public Interfaces.Analytics.Provider.Dimension searchStartPage { get { return "searchStartPage"; } }
        public Interfaces.Analytics.Provider.Dimension searchUsed { get { return "searchUsed"; } }

        /// <summary>
        /// From here to the end of the class, every getter returns (string)null instead of a name.
        /// These members exist to satisfy IDimensions; the conversion, which is not part of this
        /// class, decides what a caller finally receives.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension timeVisit
        {
            // The cast gives the null the static type string. That makes it go through the same
            // string-to-Dimension conversion that the literals use, rather than being an untyped
            // null assigned straight to Dimension. Removing the cast changes which path the
            // compiler takes.
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension accountSummary
        {
            get { return (string)null; }
        }

        /// <summary>
        /// browserHeight and browserWidth return null even though screenResolution above has text.
        /// A caller asking for window size therefore gets no name, and only the screen-level
        /// dimension is available as a string.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension browserHeight
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension browserWidth
        {
            get { return (string)null; }
        }

        /// <summary>
        /// browserType differs from browser, which returns "browser", only by its suffix. Only the
        /// shorter member yields a name.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension browserType
        {
            get { return (string)null; }
        }

        /// <summary>
        /// cookiesEnabled returns null here. thirdPartyCookieSupport and mobileCookieSupport,
        /// further down, are separate members that return null as well.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension cookiesEnabled
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension customerLoyalty
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension daysBeforeFirstPurchase
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension daysSinceLastPurchase
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension entryPageOriginal
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension geoDMA
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension homePage
        {
            get { return (string)null; }
        }

        /// <summary>
        /// javaScriptEnabled and javaScriptVersion return null, as do javaSupport,
        /// javascriptSupport and wtJavascripVersions later on. javaEnabled, near the top, is the
        /// only Java-related member with text.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension javaScriptEnabled
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension javaScriptVersion
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension linkCustom
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension linkDownload
        {
            get { return (string)null; }
        }

        /// <summary>
        /// The mobile block runs from mobileAudioSupport to mobileVideoSupport, and every member in
        /// it returns null. mobileDevices and mobileBrowsers near the end are separate members
        /// outside this run, and they also return null.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileAudioSupport
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileColorDepth
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileCookieSupport
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileDeviceName
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileDeviceNumberTransmit
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileDRM
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileImageSupport
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileInformationServices
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileJavaVM
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileMailDecoration
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileManufacturer
        {
            get { return (string)null; }
        }

        /// <summary>
        /// The three mobileMax*UrlLength members, like the rest of this block, carry no number or
        /// name here. Any length value would have to come from elsewhere, since each getter returns
        /// only the null conversion.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileMaxBookmarkUrlLength
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileMaxBrowserUrlLength
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileMaxMailUrlLength
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileNetProtocols
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileOS
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobilePushToTalk
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileScreenHeight
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileScreenWidth
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileScreenSize
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileVideoSupport
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension pagesNotFound
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension pathLength
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension trackingCode
        {
            get { return (string)null; }
        }

        /// <summary>
        /// referringDomain returns null, in contrast to referralPath, which is string-backed.
        /// WtReferringDomain, later, is yet another member with null.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension referringDomain
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension referringDomainOriginal
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension returnFrequency
        {
            get { return (string)null; }
        }

        /// <summary>
        /// The searchEngine family, from searchEngine to searchEnginePaidKeyword, returns null
        /// throughout. It is distinct from the string-backed search group above, which starts with
        /// searchCategory.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension searchEngine
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension searchEngineNatural
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension searchEngineNaturalKeyword
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension searchEngineNaturalPageRank
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension searchEnginePaid
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension searchEnginePaidKeyword
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension siteSection
        {
            get { return (string)null; }
        }

        /// <summary>
        /// state returns null, while region and country above have text. A caller wanting a
        /// sub-national location can only get a name through region.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension state
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension surveybase
        {
            get { return (string)null; }
        }

        /// <summary>
        /// timezone returns null, and gmtOffsets further down returns null too. No
        /// time-zone-related member in this class yields a name.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension timezone
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension tntbase
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension topLevelDomain
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension video
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension videoPlayers
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension zip
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension campaignsPurchaseConversionFunnel
        {
            get { return (string)null; }
        }

        /// <summary>
        /// From here on, names mix capitalised and lower-case starts, such as WTCampaigns,
        /// WtCountries and productsByCountries. Since lookup is case-sensitive, each spelling must
        /// match its IDimensions member exactly or it counts as a separate, unimplemented member.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension WTCampaigns
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension DemandChannels
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension Partners
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension MarketingPrograms
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension MarketingActivities
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension CreativeTypes
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension Creatives
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension Offers
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension Placements
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension CampaignIds
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension SameVisitCampaignIds
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension SameVisitCampaignNames
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension CampaignsByNewVsReturningVisitors
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension CampaignsByNewAndRepeatBuyers
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension CampaignsByCustomerValue
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension CampaignsByCountries
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension CampaignsByRegions
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension CampaignsByStates
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension CampaignsByMSA
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension CampaignsByDMA
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension CampaignsByTime
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension EmailCampaigns
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension EmailCampaignsConversionFunnel
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension OnsiteAdImpressions
        {
            get { return (string)null; }
        }

        /// <summary>
        /// The identifier must match the IDimensions member character for character. Changing it
        /// here alone leaves that member unimplemented and stops compilation. The same applies to
        /// colorPalett and wtJavascripVersions below.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension OnsiteAdCclickthroughs
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension OnsiteAdClickthroughRates
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension ReferringSite
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension WtReferringDomain
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension ReferringPage
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension InitialReferrers
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension MostRecentSearchEnginesAll
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension MostRecentSearchEnginesPaid
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension MostRecentSearchEnginesOrganic
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension MostRecentSearchPhrasesAll
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension MostRecentSearchPhrasesPaid
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension MostRecentSearchPhrasesOrganic
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension InitialSearchEngines
        {
            get { return (string)null; }
        }

        /// <summary>
        /// SearchPhrases and SearchKeywords return null, unlike the lower-case searchKeyword above.
        /// Their names differ only in case and plurality from a string-backed member.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension SearchPhrases
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension SearchKeywords
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension TopVisitors
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension NewVsReturningVisitors
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension CustomerValue
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension DomainNames
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension GeographyDrilldown
        {
            get { return (string)null; }
        }

        /// <summary>
        /// WtCountries and WtCities return null, while country and city near the top return
        /// "country" and "city". Callers that need a location name should use the short forms.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension WtCountries
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension WtCities
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension DesignatedMarketingAreas
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension MetropolitanStatisticalAreas
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension PrimaryMetropolitanStatisticalAreas
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension AreaCodes
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension CustomersAndNonCustomers
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension NewAndRepeatBuyers
        {
            get { return (string)null; }
        }

        /// <summary>
        /// WtProducts and the Product* members down to ProductSkus return null. productName,
        /// productCategory and productSku in the transaction group are the only product-related
        /// members with text.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension WtProducts
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension ProductCategories
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension ProductSubCategories
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension ProductsBySuppliers
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension ProductsByManufacturers
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension ProductSkus
        {
            get { return (string)null; }
        }

        /// <summary>
        /// The productsBy* series, from productsByDemandChannels to productsByDMA, is one member
        /// per breakdown, and every one returns null. No parameterised form exists, so each
        /// breakdown is a separate member of the contract.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productsByDemandChannels
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension productsByPartners
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension productsByMarketingPrograms
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension productsByMarketingActivities
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension productsByCreativeTypes
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension productsByCreatives
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension productsByOffers
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension productsBySearchEngines
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension productsByNewVsReturningVisitors
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension productsByNewAndRepeatBuyers
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension productsByCountries
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension productsByRegions
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension productsByStates
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension productsByMSA
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension productsByDMA
        {
            get { return (string)null; }
        }

        /// <summary>
        /// The salesCycle and newBuyerSalesCycle variants all return null, as does
        /// TimeBetweenPurchases. daysToTransaction is the only purchase-timing member with a name.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension newBuyerSalesCycle
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension newBuyerSalesCycleByProduct
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension newBuyerSalesCycleByProductCategory
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension newBuyerSalesCycleByCampaign
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension salesCycle
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension salesCycleByProduct
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension salesCycleByProductCategory
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension TimeBetweenPurchases
        {
            get { return (string)null; }
        }

        /// <summary>
        /// The rss, media and ria members through consumerGeneratedMedia all return null. No member
        /// in this class names a feed or media dimension with text.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension rssSubscriptionsSummary
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension rssFeedUsage
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension geographyByRSSFeeds
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mediaTypeSummary
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mediaUsage
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension riaContentUsage
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension riaFeatureUsage
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension consumerGeneratedMedia
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension testVariantPurchaseConversionFunnel
        {
            get { return (string)null; }
        }

        /// <summary>
        /// pages returns null, unlike pagePath and pageTitle, which are string-backed.
        /// contentGroups and its variants below return null as well.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension pages
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension contentGroups
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension contentGroupsAndSubGroups
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension contentGroupDuration
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension entryPages
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension exitPages
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension singlePageVisits
        {
            get { return (string)null; }
        }

        /// <summary>
        /// WtBrowsers and browsersByVersion return null. browser and browserVersion near the top
        /// are their string-backed counterparts.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension WtBrowsers
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension browsersByVersion
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension spiders
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension WtPlatforms
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension WtLanguages
        {
            get { return (string)null; }
        }

        /// <summary>
        /// screenResolutions, plural, returns null, while screenResolution, singular, returns
        /// "screenResolution". A one-letter difference decides whether the caller gets a name.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension screenResolutions
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension colorPalett
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension javaSupport
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension javascriptSupport
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension wtJavascripVersions
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension thirdPartyCookieSupport
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension gmtOffsets
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension ieConnectionType
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileDevices
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension mobileBrowsers
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension browsingHours
        {
            get { return (string)null; }
        }

        /// <summary>
        /// keyMetrics and measures are the last members and return null like everything from
        /// timeVisit onward. Anything appended after them must still return a Dimension to satisfy
        /// the declared property type.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension keyMetrics
        {
            get { return (string)null; }
        }

        public Interfaces.Analytics.Provider.Dimension measures
        {
            get { return (string)null; }
        }
    }
}
