using System;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Responsible for transforming rules into asp.net validators, for use on the server.
    /// asp.net web sites only perform validation of the submitted form, using validators.
    /// </summary>
    public class PageRuleTransformer : IPageRuleTransformer
    {
        public PageRuleTransformer()
        {
        }

        /// <summary>
        /// Transforms the rule to an asp.net validator for use on the server side.
        /// </summary>
        /// <param name="controlToValidate">The control to be validated.</param>
        /// <param name="rule">The rule to be transformed.</param>
        /// <returns>asp.net validator, or null</returns>
        public IValidator TransformRule(Control controlToValidate, Rule rule)
        {
            if (rule == null || controlToValidate == null)
            {
                throw new ArgumentNullException();
            }
            // The page check repeats the one in RuleManager, because the transformer can also be
            // called on its own.
            if (controlToValidate.Page == null)
            {
                throw new InvalidOperationException("Rule cannot be applied until the control has been added to the page!");
            }
            return rule.BuildServerSideValidator(controlToValidate);
        }
    }
}
