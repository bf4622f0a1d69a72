/*
 * Runs every added rule in the order it was added and stops at the first one that throws; because
 * the validator is itself a rule, one validator can be nested inside another.
 */
namespace Jallavik.Cms.Search
{
    using System.Collections.Generic;

    public class CriteriaValidator : ICriteriaValidator, ICriteriaValidationRule
    {
        private List<ICriteriaValidationRule> rules;

        public CriteriaValidator()
        {
            rules = new List<ICriteriaValidationRule>();
        }

        public void AddRule( ICriteriaValidationRule rule )
        {
            rules.Add( rule );
        }

        public void Validate()
        {            
            rules.ForEach( r =>
            {
                r.Validate();
            } );
        }
    }
}
