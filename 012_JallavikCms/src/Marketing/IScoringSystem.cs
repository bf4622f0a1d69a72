/*
 * Manages scoring systems and their integer event values, both looked up by string names. Load and
 * Reload each return a list of systems.
 */
namespace Jallavik.Cms.Marketing
{
    using System.Collections.Generic;
    
    using Jallavik.Cms;

    public interface IScoringSystem : IBaseCMSAPI<ScoringSystemData, ScoringSystemProperty>, ICmsObject
    {
        int GetEventValue(string scoringSystem, string eventName);
        void SetEventValue(string scoringSystem, string eventName, int val);
        List<ScoringSystemData> Load();
        List<ScoringSystemData> Reload();
    }
}
