/*
 * Optional start and end times, each of which may be null on its own.
 */
#region

using System;

#endregion

namespace Jallavik.Cms.Connector.Brightcove
{
    public class ScheduleModel
    {
        public DateTime? starts_at { get; set; }

        public DateTime? ends_at { get; set; }
    }
}
