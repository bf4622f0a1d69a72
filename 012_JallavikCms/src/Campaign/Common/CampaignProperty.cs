/*
 * Names the campaign fields Id to LastUpdated, numbered 0 to 4.
 */
#region Using Directives


#endregion

namespace Jallavik.Cms.Campaign.Common
{
    public enum CampaignProperty
    {
        Id,
        StartDate,
        EndDate,
        DateCreated,
        LastUpdated
    }
}
