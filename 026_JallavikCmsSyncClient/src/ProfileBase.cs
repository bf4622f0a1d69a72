/*
 * Serializable holder of profile details; the constructor sets Id and ParentId to -1, Name and
 * Description to empty strings, both dates to DateTime.MinValue, Status to Enabled and Type to
 * All, while ExternalArgs stays null.
 */
using System;
using Jallavik.FileSync.Common;

namespace Jallavik.Cms.Sync.Client
{
    /// <summary>
    /// Class that contains profile details
    /// </summary>
    [Serializable]
    public class ProfileBase
    {
        #region  ProfileDetails

        public ProfileBase()
        {
            Id = -1;
            ParentId = -1;
            Name = string.Empty;
            Description = string.Empty;
            DateCreated = DateTime.MinValue;
            DateModified = DateTime.MinValue;
            Status = ProfileStatus.Enabled;
            Type = ProfileType.All;
        }

        public long Id { get; set; }
        public long ParentId { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public DateTime DateCreated { get; set; }
        public DateTime DateModified { get; set; }
        public ProfileStatus Status { get; set; }
        public ProfileType Type { get; set; }
        public string ExternalArgs { get; set; }                
        #endregion
    }
}
