/*
 * Campaign fields, which ICampaign passes as IBaseCMSAPI's second type argument.
 */
namespace Jallavik.Cms.Marketing
{
    public enum CampaignProperty
    {
        Id, 
        Name, 
        Code, 
        StartDate, 
        EndDate, 
        TypeId, 
        ProgramId, 
        AudienceSize, 
        Cost, 
        CostModel,
        TypeName
    }
}
