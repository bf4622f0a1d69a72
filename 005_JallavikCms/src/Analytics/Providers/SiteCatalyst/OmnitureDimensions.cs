namespace Jallavik.Cms.Analytics.Providers.SiteCatalyst
{
    using Interfaces.Analytics.Provider;

    /// <summary>
    /// Contains all of the values in the Adobe Site Catalyst dimensions enum
    /// </summary>
    public class OmnitureDimensions : IDimensions
    {
        #region Browser dimensions
        /// <summary>
        /// Browser
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension browser
        { get { return (Interfaces.Analytics.Provider.Dimension)"browser"; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension browserVersion
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }
        #endregion

        #region GEO dimensions

        /// <summary>
        /// City
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension city
        { get { return (Interfaces.Analytics.Provider.Dimension)"geoCity"; } }

        /// <summary>
        /// Connection Type
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension connectionSpeed
        { get { return (Interfaces.Analytics.Provider.Dimension)"connectionType"; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension continent
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Count of Visits
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension countOfVisits
        { get { return (Interfaces.Analytics.Provider.Dimension)"visitNumber"; } }

        /// <summary>
        /// Country
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension country
        { get { return (Interfaces.Analytics.Provider.Dimension)"geoCountry"; } }

        /// <summary>
        /// Date
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension date
        { get { return (Interfaces.Analytics.Provider.Dimension)"datetime"; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension day
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension daysSinceLastVisit
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension flashVersion
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Hostname
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension hostname
        { get { return (Interfaces.Analytics.Provider.Dimension)"server"; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension hour
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Java Enabled
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension javaEnabled
        { get { return (Interfaces.Analytics.Provider.Dimension)"javaEnabled"; } }

        /// <summary>
        /// Language
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension language
        { get { return (Interfaces.Analytics.Provider.Dimension)"language"; } }

        /// <summary>
        /// Latitude
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension latitude
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Longitude
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension longitude
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Month
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension month
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension networkDomain
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Connection Domain
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension networkLocation
        { get { return (Interfaces.Analytics.Provider.Dimension)"domain"; } }

        /// <summary>
        /// Page Depth
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension pageDepth
        { get { return (Interfaces.Analytics.Provider.Dimension)"pageDepth"; } }

        /// <summary>
        /// Operating System
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension operatingSystem
        { get { return (Interfaces.Analytics.Provider.Dimension)"operatingSystem"; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension operatingSystemVersion
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Region
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension region
        { get { return (Interfaces.Analytics.Provider.Dimension)"geoRegion"; } }

        /// <summary>
        /// Color Depth (Screen Color Depth is the more proper value although it is not listed as a standard.)
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension screenColors
        { get { return (Interfaces.Analytics.Provider.Dimension)"monitorColorDepth"; } }

        /// <summary>
        /// Monitor Resolution (Screen Resolution is more technically accurate.)
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension screenResolution
        { get { return (Interfaces.Analytics.Provider.Dimension)"monitorResolution"; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension subContinent
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension userDefinedValue
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension visitorType
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Week
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension week
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Year
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension year
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        #endregion

        #region Marketing Dimensions

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension adContent
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension adGroup
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension adSlot
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension adSlotPosition
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension campaign
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension keyword
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Referrer Type
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension medium
        { get { return (Interfaces.Analytics.Provider.Dimension)"referrerType"; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension referralPath
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Referrer
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension source
        { get { return (Interfaces.Analytics.Provider.Dimension)"referrer"; } }
        #endregion

        #region Page/site dimensions

        /// <summary>
        /// Exit Page
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension exitPagePath
        { get { return (Interfaces.Analytics.Provider.Dimension)"linkExit"; } }

        /// <summary>
        /// Entry Page
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension landingPagePath
        { get { return (Interfaces.Analytics.Provider.Dimension)"entryPage"; } }

        /// <summary>
        /// Previous Page
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension previousPagePath
        { get { return (Interfaces.Analytics.Provider.Dimension)"previousPagePath"; } }

        /// <summary>
        /// Next Page
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension nextPagePath
        { get { return (Interfaces.Analytics.Provider.Dimension)"nextPagePath"; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension pagePath
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Pages
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension pageTitle
        { get { return (Interfaces.Analytics.Provider.Dimension)"page"; } }
        #endregion

        #region Sales dimensions

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension affiliation
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension daysToTransaction
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Product Category
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productCategory
        { get { return (Interfaces.Analytics.Provider.Dimension)"category"; } }

        /// <summary>
        /// Product Name
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productName
        { get { return (Interfaces.Analytics.Provider.Dimension)"product"; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productSku
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension transactionId
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }
        #endregion

        #region Search Dimensions

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension searchCategory
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension searchDestinationPage
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Search Engine Keyword
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension searchKeyword
        { get { return (Interfaces.Analytics.Provider.Dimension)"searchEngineKeyword"; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension searchKeywordRefinement
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension searchStartPage
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// No equivelant value exists at this time.
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension searchUsed
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Time of Visit
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension timeVisit
        { get { return (Interfaces.Analytics.Provider.Dimension)"timeVisit"; } }
        #endregion

        #region Other Dimensions

        /// <summary>
        /// Account Summary
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension accountSummary
        { get { return (Interfaces.Analytics.Provider.Dimension)"accountSummary"; } }

        /// <summary>
        /// Browser Height
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension browserHeight
        { get { return (Interfaces.Analytics.Provider.Dimension)"browserHeight"; } }

        /// <summary>
        /// Browser Width
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension browserWidth
        { get { return (Interfaces.Analytics.Provider.Dimension)"browserWidth"; } }

        /// <summary>
        /// Browser Type
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension browserType
        { get { return (Interfaces.Analytics.Provider.Dimension)"browserType"; } }

        /// <summary>
        /// Cookies Enabled
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension cookiesEnabled
        { get { return (Interfaces.Analytics.Provider.Dimension)"cookiesEnabled"; } }

        /// <summary>
        /// Customer Loyalty
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension customerLoyalty
        { get { return (Interfaces.Analytics.Provider.Dimension)"customerLoyalty"; } }

        /// <summary>
        /// Days Before First Purchase
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension daysBeforeFirstPurchase
        { get { return (Interfaces.Analytics.Provider.Dimension)"daysBeforeFirstPurchase"; } }

        /// <summary>
        /// Days Since Last Purchase
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension daysSinceLastPurchase
        { get { return (Interfaces.Analytics.Provider.Dimension)"daysSinceLastPurchase"; } }

        /// <summary>
        /// Entry Page Original
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension entryPageOriginal
        { get { return (Interfaces.Analytics.Provider.Dimension)"entryPageOriginal"; } }

        /// <summary>
        /// GEO DMA
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension geoDMA
        { get { return (Interfaces.Analytics.Provider.Dimension)"geoDMA"; } }

        /// <summary>
        /// Home Page
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension homePage
        { get { return (Interfaces.Analytics.Provider.Dimension)"homePage"; } }

        /// <summary>
        /// JavaScript Enabled
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension javaScriptEnabled
        { get { return (Interfaces.Analytics.Provider.Dimension)"javaScriptEnabled"; } }

        /// <summary>
        /// Javascript Version
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension javaScriptVersion
        { get { return (Interfaces.Analytics.Provider.Dimension)"javaScriptVersion"; } }

        /// <summary>
        /// Exit Links
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension linkCustom
        { get { return (Interfaces.Analytics.Provider.Dimension)"linkCustom"; } }

        /// <summary>
        /// Download Links
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension linkDownload
        { get { return (Interfaces.Analytics.Provider.Dimension)"linkDownload"; } }

        /// <summary>
        /// Mobile Audio Support
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileAudioSupport
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileAudioSupport"; } }

        /// <summary>
        /// Mobile Color Depth
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileColorDepth
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileColorDepth"; } }

        /// <summary>
        /// Mobile Cookie Support
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileCookieSupport
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileCookieSupport"; } }

        /// <summary>
        /// Mobile Device Name
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileDeviceName
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileDeviceName"; } }

        /// <summary>
        /// Mobile Device Number Transmit
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileDeviceNumberTransmit
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileDeviceNumberTransmit"; } }

        /// <summary>
        /// Mobile DRM
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileDRM
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileDRM"; } }

        /// <summary>
        /// Mobile Image Support
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileImageSupport
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileImageSupport"; } }

        /// <summary>
        /// Mobile Information Services
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileInformationServices
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileInformationServices"; } }

        /// <summary>
        /// Mobile Java VM
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileJavaVM
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileJavaVM"; } }

        /// <summary>
        /// Mobile Mail Decoration
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileMailDecoration
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileMailDecoration"; } }

        /// <summary>
        /// Mobile Manufacturer
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileManufacturer
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileManufacturer"; } }

        /// <summary>
        /// Mobile Max Bookmark Url Length
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileMaxBookmarkUrlLength
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileMaxBookmarkUrlLength"; } }

        /// <summary>
        /// Mobile Max Browser Url Length
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileMaxBrowserUrlLength
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileMaxBrowserUrlLength"; } }

        /// <summary>
        /// Mobile Max Mail Url Length
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileMaxMailUrlLength
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileMaxMailUrlLength"; } }

        /// <summary>
        /// Mobile Net Protocols
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileNetProtocols
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileNetProtocols"; } }

        /// <summary>
        /// Mobile OS
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileOS
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileOS"; } }

        /// <summary>
        /// Mobile Push to Talk
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobilePushToTalk
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobilePushToTalk"; } }

        /// <summary>
        /// Mobile Screen Height
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileScreenHeight
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileScreenHeight"; } }

        /// <summary>
        /// Mobile Screen Width
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileScreenWidth
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileScreenWidth"; } }

        /// <summary>
        /// Mobile Screen Size
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileScreenSize
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileScreenSize"; } }

        /// <summary>
        /// Mobile Video Support
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileVideoSupport
        { get { return (Interfaces.Analytics.Provider.Dimension)"mobileVideoSupport"; } }

        /// <summary>
        /// Pages Not Found
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension pagesNotFound
        { get { return (Interfaces.Analytics.Provider.Dimension)"pagesNotFound"; } }

        /// <summary>
        /// Path Length
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension pathLength
        { get { return (Interfaces.Analytics.Provider.Dimension)"pathLength"; } }

        /// <summary>
        /// Tracking Code
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension trackingCode
        { get { return (Interfaces.Analytics.Provider.Dimension)"trackingCode"; } }

        /// <summary>
        /// Referring Domain
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension referringDomain
        { get { return (Interfaces.Analytics.Provider.Dimension)"referringDomain"; } }


        /// <summary>
        /// Referring Domain Original
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension referringDomainOriginal
        { get { return (Interfaces.Analytics.Provider.Dimension)"referringDomainOriginal"; } }

        /// <summary>
        /// Return Frequency
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension returnFrequency
        { get { return (Interfaces.Analytics.Provider.Dimension)"returnFrequency"; } }

        /// <summary>
        /// Search Engine
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension searchEngine
        { get { return (Interfaces.Analytics.Provider.Dimension)"searchEngine"; } }

        /// <summary>
        /// Search Engine Natural
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension searchEngineNatural
        { get { return (Interfaces.Analytics.Provider.Dimension)"searchEngineNatural"; } }

        /// <summary>
        /// Search Engine Natural Keyword
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension searchEngineNaturalKeyword
        { get { return (Interfaces.Analytics.Provider.Dimension)"searchEngineNaturalKeyword"; } }

        /// <summary>
        /// Search Engine Natural Page Rank
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension searchEngineNaturalPageRank
        { get { return (Interfaces.Analytics.Provider.Dimension)"searchEngineNaturalPageRank"; } }

        /// <summary>
        /// Search Engine Paid
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension searchEnginePaid
        { get { return (Interfaces.Analytics.Provider.Dimension)"searchEnginePaid"; } }

        /// <summary>
        /// Search Engine Paid Keyword
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension searchEnginePaidKeyword
        { get { return (Interfaces.Analytics.Provider.Dimension)"searchEnginePaidKeyword"; } }

        /// <summary>
        /// Site Section
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension siteSection
        { get { return (Interfaces.Analytics.Provider.Dimension)"siteSection"; } }

        /// <summary>
        /// State
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension state
        { get { return (Interfaces.Analytics.Provider.Dimension)"state"; } }

        /// <summary>
        /// Survey Base
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension surveybase
        { get { return (Interfaces.Analytics.Provider.Dimension)"surveybase"; } }

        /// <summary>
        /// Time Zone (From GMT)
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension timezone
        { get { return (Interfaces.Analytics.Provider.Dimension)"timezone"; } }

        /// <summary>
        /// Test&Target Bias Results
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension tntbase
        { get { return (Interfaces.Analytics.Provider.Dimension)"tntbase"; } }

        /// <summary>
        /// Top Level Domain
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension topLevelDomain
        { get { return (Interfaces.Analytics.Provider.Dimension)"topLevelDomain"; } }

        /// <summary>
        /// Video
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension video
        { get { return (Interfaces.Analytics.Provider.Dimension)"video"; } }

        /// <summary>
        /// Video Players
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension videoPlayers
        { get { return (Interfaces.Analytics.Provider.Dimension)"videoPlayers"; } }

        /// <summary>
        /// ZIP
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension zip
        { get { return (Interfaces.Analytics.Provider.Dimension)"zip"; } }
        #endregion

        #region Undocumented dimensions

        /// <summary>
        /// Campaigns Purchase Conversion Funnel
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension campaignsPurchaseConversionFunnel
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// WT Campaigns
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension WTCampaigns
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Demand Channels
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension DemandChannels
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Partners
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension Partners
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Marketing Programs
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension MarketingPrograms
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Marketing Activities
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension MarketingActivities
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Creative Types
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension CreativeTypes
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Creatives
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension Creatives
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Offers
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension Offers
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Placements
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension Placements
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Campaign Ids
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension CampaignIds
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Same Visit Campaign Ids
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension SameVisitCampaignIds
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Same Visit Campaign Names
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension SameVisitCampaignNames
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Campaigns By New VS Returning Visitors
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension CampaignsByNewVsReturningVisitors
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Campaigns By New And Repeat Buyers
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension CampaignsByNewAndRepeatBuyers
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Campaign Value
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension CampaignsByCustomerValue
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Campaigns By Countries
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension CampaignsByCountries
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Campaigns By Regions
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension CampaignsByRegions
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Campaigns By States
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension CampaignsByStates
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Campaigns By MSA
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension CampaignsByMSA
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Campaigns By DMA
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension CampaignsByDMA
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Campaigns By Time
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension CampaignsByTime
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Email Campaigns
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension EmailCampaigns
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Email Campaigns Conversion Funnel
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension EmailCampaignsConversionFunnel
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Onsite Ad Impressions
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension OnsiteAdImpressions
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Onsite Ad CClickthroughs
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension OnsiteAdCclickthroughs
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Onsite Ad Clickthrough Rates
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension OnsiteAdClickthroughRates
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Referring Site
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension ReferringSite
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// WT Referring Domain
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension WtReferringDomain
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }


        /// <summary>
        /// Referring Page
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension ReferringPage
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Initial Referrers
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension InitialReferrers
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Most Recent Search Engines All
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension MostRecentSearchEnginesAll
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Most Recent Search Engines Paid
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension MostRecentSearchEnginesPaid
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Most Recent Search Engines Organic
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension MostRecentSearchEnginesOrganic
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Most Recent Search Phrases All
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension MostRecentSearchPhrasesAll
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Most Recent Search Phrases Paid
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension MostRecentSearchPhrasesPaid
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Most Recent Search Phrases Organic
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension MostRecentSearchPhrasesOrganic
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Initial Search Engines
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension InitialSearchEngines
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Search Phrases
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension SearchPhrases
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Search Keywords
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension SearchKeywords
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Top Visitors
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension TopVisitors
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// New VS Returning Visitors
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension NewVsReturningVisitors
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Customer Value
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension CustomerValue
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Domain Names
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension DomainNames
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Geography Drilldown
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension GeographyDrilldown
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// WT Countries
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension WtCountries
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// WT Cities
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension WtCities
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Designated Marketing Areas
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension DesignatedMarketingAreas
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Metropolitan Statistical Areas
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension MetropolitanStatisticalAreas
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Primary Metropolitan Statistical Areas
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension PrimaryMetropolitanStatisticalAreas
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Area Codes
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension AreaCodes
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Customers And Non Customers
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension CustomersAndNonCustomers
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// New And Repeat Buyers
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension NewAndRepeatBuyers
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// WT Products
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension WtProducts
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Product Categories
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension ProductCategories
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Product Sub Categories
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension ProductSubCategories
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By Suppliers
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension ProductsBySuppliers
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By Manufacturers
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension ProductsByManufacturers
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Product Skus
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension ProductSkus
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By Demand Channels
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productsByDemandChannels
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By Partners
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productsByPartners
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By Marketing Programs
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productsByMarketingPrograms
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By Marketing Activities
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productsByMarketingActivities
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By Creative Types
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productsByCreativeTypes
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By Creatives
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productsByCreatives
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By Offers
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productsByOffers
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By Search Engines
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productsBySearchEngines
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By New VS Returning Visitors
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productsByNewVsReturningVisitors
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By New And Repeat Buyers
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productsByNewAndRepeatBuyers
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By Countries
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productsByCountries
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By Regions
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productsByRegions
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By States
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productsByStates
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By MSA
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productsByMSA
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Products By DMA
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension productsByDMA
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// New Buyer Sales Cycle
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension newBuyerSalesCycle
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// New Buyer Sales Cycle By Product
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension newBuyerSalesCycleByProduct
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// New Buyer Sales Cycle By Product Category
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension newBuyerSalesCycleByProductCategory
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// New Buyer Sales Cycle By Campaign
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension newBuyerSalesCycleByCampaign
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Sales Cycle
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension salesCycle
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Sales Cycle By Product
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension salesCycleByProduct
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Sales Cycle By Product Category
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension salesCycleByProductCategory
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Time Between Purchases
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension TimeBetweenPurchases
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// RSS Subscriptions Summary
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension rssSubscriptionsSummary
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// RSS Feed Usage
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension rssFeedUsage
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Geography By RSS Feeds
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension geographyByRSSFeeds
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Media Type Summary
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mediaTypeSummary
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Media Usage
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mediaUsage
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// RIA Content Usage
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension riaContentUsage
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// RIA Feature Usage
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension riaFeatureUsage
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Consumer Generated Media
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension consumerGeneratedMedia
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Test & Target Purchase Variants
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension testVariantPurchaseConversionFunnel
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }


        /// <summary>
        /// Pages
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension pages
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Content Groups
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension contentGroups
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Content Groups And Sub Groups
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension contentGroupsAndSubGroups
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Content Group Duration
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension contentGroupDuration
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Entry Pages
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension entryPages
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Exit Pages
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension exitPages
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Single Page Visits
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension singlePageVisits
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// WT Browsers
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension WtBrowsers
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Browsers By Version
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension browsersByVersion
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Spiders
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension spiders
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// WT Platforms
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension WtPlatforms
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// WT Languages
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension WtLanguages
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Screen Resolutions
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension screenResolutions
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Color Palett
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension colorPalett
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Java Support
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension javaSupport
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Javascript Support
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension javascriptSupport
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// WT Javascrip Versions
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension wtJavascripVersions
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Third Party Cookie Support
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension thirdPartyCookieSupport
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// GMT Offsets
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension gmtOffsets
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Ie Connection Type
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension ieConnectionType
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Mobile Devices
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileDevices
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Mobile Browsers
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension mobileBrowsers
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Browsing Hours
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension browsingHours
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Key Metrics
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension keyMetrics
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        /// <summary>
        /// Measures
        /// </summary>
        public Interfaces.Analytics.Provider.Dimension measures
        { get { return (Interfaces.Analytics.Provider.Dimension)(string)null; } }

        #endregion

    }
}
