namespace Jallavik.Cms.Marketing
{
    using System;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Summary description for ScoreData
    /// </summary>
    [Serializable]
    public class ScoreData
    {
        /// <summary>
        /// Initializes a new instance of the ScoreData class.
        /// </summary>
        public ScoreData()
        {
        }

        /// <summary>
        /// Gets or sets the name of the event.
        /// </summary>
        public string EventName { get; set; }

        /// <summary>
        /// Gets or sets the id of the object.
        /// </summary>
        public string ObjectId {get; set; }

        /// <summary>
        /// Gets or sets the object type.
        /// </summary>
        public Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes ObjectType { get; set; }

        /// <summary>
        /// Gets or sets the scoring event id.
        /// </summary>
        public long ScoringEventId { get; set; }

        /// <summary>
        /// Gets or sets the scoring system id.
        /// </summary>
        public long ScoringSystemId { get; set; }

        /// <summary>
        /// Gets or sets the total score.
        /// </summary>
        public int Total { get; set; }
    }
}
