/*
 * Holds the string names of object strategies in one catalogue, grouped by area in nested classes
 * such as Commerce, Community, Core and Mobile. Callers refer to a constant instead of repeating a
 * literal. Every member is a public const string. Every class except Mobile has a private
 * constructor, so only the constants are used and no instance is created; Mobile's constructor is
 * public. Most values equal their constant's name, but a few differ, such as Core.ForumStrategy,
 * whose value is "Forum".
 */
namespace Jallavik.Cms
{
    /// <summary>
    /// Values are const, so the C# compiler copies them into each referencing assembly; a changed
    /// value reaches a caller only when that caller is rebuilt. No two constants in the catalogue
    /// share a value.
    /// </summary>
    public class StrategyNames
    {
        /// <summary>
        /// Private, so the catalogue is reached only through its nested classes and their
        /// constants.
        /// </summary>
        private StrategyNames() { }

        public class Commerce
        {
            public const string Inventory = "Inventory";
            public const string Coupon = "Coupon";
            public const string BasketCalculator = "BasketCalculator";
            public const string CouponCalculator = "CouponCalculator";
            public const string ShippingCalculator = "ShippingCalculator";
            public const string TaxCalculator = "TaxCalculator";
            public const string Country = "Country";
            public const string Region = "Region";
            public const string Basket = "Basket";
            public const string Order = "Order";
            public const string Customer = "Customer";
            public const string CatalogEntry = "CatalogEntry";
            private Commerce() { }
        }

        public class Messaging
        {
            public const string CmsMessage = "CmsMessage";
            public const string CmsMessageType = "CmsMessageType";
            private Messaging() { }
        }

        public class Community
        {
            public const string CommunityGroup = "CommunityGroup";
            public const string Tag = "Tag";
            public const string MessageBoard = "MessageBoard";
            public const string Blog = "Blog";
            public const string MicroMessage = "MicroMessage";
            public const string Friends = "Friends";
            public const string FriendsTaxonomy = "FriendsTaxonomy";
            public const string Favorite = "Favorite";
            public const string FavoriteTaxonomy = "FavoriteTaxonomy";
            public const string Rating = "Rating";
            private Community() { }
        }

        public class Notifications
        {
            public const string NotificationAgentSetting = "NotificationAgentSetting";
            public const string UserNotificationSetting = "UserNotificationSetting";
            public const string NotificationPreferenceSetting = "NotificationPreferenceSetting";
            private Notifications() { }
        }

        public class Core
        {
            public const string Configuration = "Configuration";
            public const string Content = "Content";
            public const string ContentRating = "ContentRating";
            public const string Folder = "Folder";
            public const string User = "User";
            /// <summary>
            /// The value is "Forum", without the Strategy suffix that the constant's name carries.
            /// </summary>
            public const string ForumStrategy = "Forum";
            public const string WebEvent = "WebEvent";
            public const string MetaData = "MetaData";
            public const string Library = "Library";
            public const string Form = "Form";
            public const string Template = "Template";
            public const string CustomProperty = "CustomProperty";
            public const string Permission = "Permission";
            public const string Task = "Task";
            public const string TaskCategory = "TaskCategory";
            public const string Flag = "Flag";
            public const string Role = "Role";
            private Core() { }
        }

        public class CoreService
        {
            public const string ESyncNotification = "ESyncNotification";
            public const string ESyncDataTransform = "ESyncDataTransform";
            public const string LoadBalancerNotification = "LoadBalancerNotification";
            private CoreService() { }
        }

        public class Navigation
        {
            public const string Taxonomy = "Taxonomy";
            public const string Collection = "Collection";
            public const string TaxonomyItem = "TaxonomyItem";
            public const string Menu = "Menu";
            private Navigation() { }
        }

        public class Marketing
        {
            public const string Subscriber = "Subscriber";
            public const string List = "List";
            private Marketing() { }
        }

        public class Analytics
        {
            public const string Visitor = "Visitor";
            private Analytics() { }
        }

        public class Localization
        {
            /// <summary>
            /// The value is "Localization", the enclosing class's name rather than this constant's
            /// own name.
            /// </summary>
            public const string LocalizationImportExport = "Localization";
            public const string LocalizationObject = "LocalizationObject";
            public const string MachineTranslation = "MachineTranslation";
            public const string PseudoLocalization = "PseudoLocalization";
            public const string Locale = "Locale";
            private Localization() { }
        }

        public class XmlConfiguration
        {
            /// <summary>
            /// The value is "XmlConfiguration"; the Strategy suffix in the name is not part of it.
            /// </summary>
            public const string XmlConfigurationStrategy = "XmlConfiguration";
            private XmlConfiguration() { }
        }

        public class UrlAliasing
        {
            /// <summary>
            /// The value is "UrlAliasing"; as with XmlConfiguration, the suffix in the name is
            /// dropped.
            /// </summary>
            public const string UrlAliasingStrategy = "UrlAliasing";
            public const string CommunityAlias = "CommunityAlias";
            private UrlAliasing() { }
        } 

        public class Search
        {
            /// <summary>
            /// Unlike the two constants above, this value keeps the Strategy suffix: it is
            /// "QueryStrategy".
            /// </summary>
            public const string QueryStrategy = "QueryStrategy";
            private Search() { }
        }

        public class User
        {
            public const string UserGroup = "UserGroup";
            public const string UserCustomProperty = "UserCustomProperty";
            private User() { }
        }

        public class ToDo
        {
            public const string TodoList = "TodoList";
            private ToDo() { }
        }

        public class Activities
        {
            public const string Activity = "Activity";
            public const string ActivityComment = "ActivityComment";
            private Activities() { }
        }

        public class Mobile
        {
            public const string DeviceBreakpoint = "DeviceBreakpoint";
            /// <summary>
            /// Public, unlike every other constructor in the catalogue, so Mobile can be
            /// instantiated even though it holds only a constant.
            /// </summary>
            public Mobile() { }
        }
    }
}
