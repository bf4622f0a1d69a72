namespace Jallavik.Cms.Marketing
{
    using System;

    /// <summary>
    /// Describes subject with weight data.
    /// </summary>
    [Serializable]
    public class SubjectWeightData
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public SubjectWeightData()
        {
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="subject">The subject text.</param>
        /// <param name="weight">The subject weight.</param>
        public SubjectWeightData(string subject, int weight)
        {
            // The subject and weight are stored as given, with no checks, so zero or negative
            // weights are accepted. The empty constructor lets XmlSerializer create instances.
            this.Subject = subject;
            this.Weight = weight;
        }

        /// <summary>
        /// Gets or sets the subject.
        /// </summary>
        public string Subject { get; set; }
        
        /// <summary>
        /// Gets or sets the weight.
        /// </summary>
        public int Weight { get; set; }
    }
}
