/*
 * Holds Dimension and Metric keys, each paired with a string value, in two lists that callers
 * assign and read directly.
 */
using System.Collections.Generic;
using Jallavik.Cms.Interfaces.Analytics.Provider;

namespace Jallavik.Cms.Analytics.Providers.Google
{
    public class GenericEntry
    {
        /// <summary>
        /// Both lists are null until assigned; setters keep the caller's list itself, and a key may
        /// repeat.
        /// </summary>
        private List<KeyValuePair<Dimension, string>> _dimensions;
        private List<KeyValuePair<Metric, string>> _metrics;

        public List<KeyValuePair<Dimension, string>> Dimensions
        {
            get { return _dimensions; }
            set { _dimensions = value; }
        }

        public List<KeyValuePair<Metric, string>> Metrics
        {
            get { return _metrics; }
            set { _metrics = value; }
        }
    }
}
