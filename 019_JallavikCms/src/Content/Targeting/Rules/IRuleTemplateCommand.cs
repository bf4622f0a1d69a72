using System.Collections.Generic;

namespace Jallavik.Cms.Content.Targeting.Rules
{
    /// <summary>
    /// Interface for the RuleTemplateCommands
    /// </summary>
    public interface IRuleTemplateCommand
    {
        /// <summary>
        /// The RuleTemplates that are registered for this type of command.
        /// </summary>
        ICollection<RuleTemplateWithOrder> RuleTemplates { get; set; }

        /// <summary>
        /// Executes this command.
        /// </summary>
        void Execute();
    }
}
