/*
 * A campaign's cost model: one fixed cost or a per-audience cost.
 */
namespace Jallavik.Cms.Marketing
{
    public enum CampaignCostModel
    {
        Fixed, 
        PerAudience
    }
}
