using System.Collections.Generic;

namespace Jallavik.Cms.Content.Targeting.Rules
{
    /// <summary>
    /// Interface for RuleTemplates
    /// </summary>
    public interface IRuleTemplate
    {
        /// <summary>
        /// Unique ID for RuleTemplate. This is automatically set if not explicitly set.
        /// </summary>
        string ID { get; set; }

        /// <summary>
        /// The Title of the RuleTemplate
        /// </summary>
        string Title { get; }

        /// <summary>
        /// The text to display in the UI
        /// </summary>
        string Text { get; }

        /// <summary>
        /// The fields that are configurable on the UI.
        /// </summary>
        Dictionary<string, Field> Fields { get; }

        /// <summary>
        /// Method used to evaluate the values.
        /// </summary>
        /// <param name="rule">Argument passed in containing the values to evaluate.</param>
        /// <returns>True if successful else false</returns>
        bool Evaluate(Rule rule);
    }
}
