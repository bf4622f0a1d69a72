/*
 * Signature for any function that checks a Rule and returns true or false.
 */
namespace Jallavik.Cms.Content.Targeting.Rules
{
    public delegate bool RuleEvaluator(Rule rule);
}
