using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Extensibility.Content;
using Jallavik.Cms.Search;

namespace Jallavik.Cms.Search.Strategies
{
    /// <summary>
    /// Event handler for custom properties in search indexing
    /// </summary>
    public class SearchCustomPropertyStrategy : CustomPropertyStrategy
    {
        /// <summary>
        /// The root of taxonomy tree. 
        /// </summary>
        private const string RootTaxonomyPath = "\\";

        /// <summary>
        /// The token for taxonomy that is seeded inside search term table
        /// </summary>
        private const string SearchTaxonomyPath = "\\Search_System";

        /// <summary>
        /// Allow mock crawler in unit test. 
        /// </summary>
        private ICrawler Crawler { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="SearchCustomPropertyStrategy"/> class.
        /// </summary>
        public SearchCustomPropertyStrategy()
        {
            // One crawler per strategy instance, taken from the factory; the property can be
            // swapped for a mock in tests.
            this.Crawler = ObjectFactory.GetCrawler();
        }

        /// <summary>
        /// Called after a CustomProperty is added. 
        /// </summary>
        /// <param name="data">The data.</param>
        /// <param name="eventArgs">The event args.</param>
        public override void OnAfterAddCustomProperty(CustomPropertyData data, CmsEventArgs eventArgs)
        {
            // Must run before the crawler sees the property, so any search taxonomy data is in
            // place when it is indexed.
            PrepareSearchTaxonomyData(data);
            this.Crawler.AddCustomProperty(data);
        }

        /// <summary>
        /// Called after a CustomProperty is updated.
        /// </summary>
        /// <param name="data">The data.</param>
        /// <param name="eventArgs">The event args.</param>
        public override void OnAfterUpdateCustomProperty(CustomPropertyData data, CmsEventArgs eventArgs)
        {
            // Unlike the add path, updates go straight to the crawler with no taxonomy
            // preparation.
            this.Crawler.UpdateCustomProperty(data);
        }

        /// <summary>
        /// Called after a CustomProperty is deleted.
        /// </summary>
        /// <param name="propertyId">The property id.</param>
        /// <param name="languageId">The language id.</param>
        /// <param name="eventArgs">The event args.</param>
        public override void OnAfterDeleteCustomProperty(long propertyId, int languageId, CmsEventArgs eventArgs)
        {
            // Deletion is per language, so other language versions of the same property stay
            // indexed.
            this.Crawler.DeleteCustomProperty(propertyId, languageId);
        }

        /// <summary>
        /// Called after a CustomPropertyObject is created.
        /// </summary>
        /// <param name="data">The data.</param>
        /// <param name="eventArgs">The event args.</param>
        public override void OnAfterAddCustomPropertyObject(CustomPropertyObjectData data, CmsEventArgs eventArgs)
        {
            this.Crawler.AddCustomPropertyObject(data);
        }

        /// <summary>
        /// Called after a CustomPropertyObject is updated.
        /// </summary>
        /// <param name="data">The data.</param>
        /// <param name="eventArgs">The event args.</param>
        public override void OnAfterUpdateCustomPropertyObject(CustomPropertyObjectData data, CmsEventArgs eventArgs)
        {
            this.Crawler.UpdateCustomPropertyObject(data);
        }

        /// <summary>
        /// Called after a CustomPropertyObject is deleted.
        /// </summary>
        /// <param name="objectId">The object id.</param>
        /// <param name="languageId">The language id.</param>
        /// <param name="cmsObjectType">Type of the CMS object.</param>
        /// <param name="propertyId">The property id.</param>
        /// <param name="eventArgs">The event args.</param>
        public override void OnAfterDeleteCustomPropertyObject(long objectId, int languageId, EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId, CmsEventArgs eventArgs)
        {
            // All four keys are passed through so the crawler removes only this one object's value
            // for this property and language.
            this.Crawler.DeleteCustomPropertyObject(objectId, languageId, cmsObjectType, propertyId);
        }

        /// <summary>
        /// Does nothing with the data, so adding a property behaves the same as calling the crawler
        /// directly.
        /// </summary>
        private static void PrepareSearchTaxonomyData(CustomPropertyData data)
        {
        }
    }
}
