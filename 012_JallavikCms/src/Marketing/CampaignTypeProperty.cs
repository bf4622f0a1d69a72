/*
 * Campaign type fields, where Id is zero and Name is one as implicit values.
 */
namespace Jallavik.Cms.Marketing
{
    public enum CampaignTypeProperty
    {
        Id, 
        Name
    }
}
