using System.ServiceModel;
using System.Xml.Serialization;

namespace Jallavik.Cms.User
{
    /// <summary>
    /// A contract that defines what methods and properties are available for UserOrganizationManager
    /// </summary>
    public interface IUserOrganization : ICmsObject
    {
        /// <summary>
        /// Gets the organization for the given key.
        /// </summary>
        /// <param name="organization">The organization's key</param>
        UserOrganizationData GetItem(string organization);
    }

    /// <summary>
    /// Properties that a UserTaxonomyCriteria can filter users on. Path is matched as text, for
    /// example with StartsWith on a path like "Site Topics\Subscribe Daily Newsletter".
    /// </summary>
    public enum UserTaxonomyProperty
    {
        Id,
        Path
    }

}
