/*
 * Declares an internal class UrlBuilder that has no members.
 */
namespace Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPages
{
    using System.Security.Cryptography;

    internal class UrlBuilder
    {
    }
}
