/*
 * Carries a list of rules as event data.
 */
using System.Collections.Generic; 

namespace Jallavik.Cms.Content.Targeting.Rules
{
    /// <summary />
    public class SaveEventArgs : System.EventArgs
    {
        /// <summary />
        public List<Rule> Rules = new List<Rule>();

        /// <summary />
        public SaveEventArgs(List<Rule> rules)
        {
            // Replaces the empty initial list with the caller's own list, which may be null.
            this.Rules = rules;
        }
    }
}
