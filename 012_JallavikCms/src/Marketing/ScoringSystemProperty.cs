/*
 * Scoring system fields, which IScoringSystem passes as IBaseCMSAPI's second type argument.
 */
namespace Jallavik.Cms.Marketing
{
    public enum ScoringSystemProperty
    {
        Id, 
        Name
    }
}
