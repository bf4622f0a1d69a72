/*
 * Describes a social channel by its name, domain and URL query parameter, all of them read-write
 * strings.
 */
namespace Jallavik.Cms.CampaignManagement
{
    #region Using Directives
    
    
    #endregion

    /// <summary>
    /// Social channel provider interface.
    /// </summary>
    public interface ISocialChannelProvider
    {
        string Name { get; set; }

        string SocialDomain { get; set; }

        string UrlQueryParam { get; set; }
    }
}
