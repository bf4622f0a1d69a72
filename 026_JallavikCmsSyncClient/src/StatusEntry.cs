/*
 * A plain data holder for one status record, made only of get/set properties with no logic.
 */
namespace Jallavik.Cms.Sync.Client
{
    using System;
    using Jallavik.FileSync.Common;

    public class StatusEntry
    {
        public string Code { get; set; }
        public string Message { get; set; }
        public string Error { get; set; }
        public DateTime DateCreated { get; set; }
        public StatusType StatusType { get; set; }
    }
}
