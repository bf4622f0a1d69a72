namespace Jallavik.Cms.CampaignManagement
{
}
