/*
 * Score record fields, the keys for IScoring.GetUserScore's criteria overload.
 */
namespace Jallavik.Cms.Marketing
{
    public enum ScoreProperty
    {
        EventName, 
        ObjectId, 
        ObjectType, 
        ScoringEventId, 
        ScoringSystemId, 
        ScoreDate,
        Total
    }
}
