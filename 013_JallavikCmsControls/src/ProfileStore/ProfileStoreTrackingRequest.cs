/*
 * Plain data holder with the same nine settings as ProfileStorePageViewTracking; that control
 * fills one in OnLoad and passes it to ProfileStoreTrackingService.MapTrackingData.
 */
using System;

namespace Jallavik.Cms.Controls.ProfileStore
{
  public class ProfileStoreTrackingRequest
  {
    public TrackingType TrackingType { get; set; }

    public string CustomTrackingType { get; set; }

    public string Value { get; set; }

    public string PageUri { get; set; }

    public string PageTitle { get; set; }

    public EPiServer.Profiles.Core.UserData User { get; set; }

    public DateTime? EventTime { get; set; }

    public object Payload { get; set; }

    public string RemoteAddress { get; set; }
  }
}
