namespace Jallavik.Cms.Content.Targeting.Rules
{
    /// <summary />
    public class RuleTemplateWithOrder : IOrderMetadata
    {
        /// <summary />
        public int Order { get; set; }

        /// <summary />
        public IRuleTemplate RuleTemplate { get; set; }
    }
}
