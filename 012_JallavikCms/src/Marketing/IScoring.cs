/*
 * Scores a user for an event and reads back that user's scores, optionally filtered by
 * ScoreProperty criteria. ScoringSystem() returns the IScoringSystem whose methods get and set
 * event values.
 */
namespace Jallavik.Cms.Marketing
{
    using System.Collections.Generic;
    
    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    public interface IScoring : ICmsObject
    {
        IScoringSystem ScoringSystem();
        void ScoreUser(long userId, long eventId);
        System.Collections.Generic.List<ScoreData> GetUserScore(long userId);
        System.Collections.Generic.List<ScoreData> GetUserScore(long userId, Criteria<Jallavik.Cms.Marketing.ScoreProperty> criteria);

    }

}
