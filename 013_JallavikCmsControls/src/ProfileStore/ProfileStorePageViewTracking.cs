/*
 * Collects page-view tracking settings, set as control properties, into a
 * ProfileStoreTrackingRequest during OnLoad. It passes the request, together with the hosting
 * Page, to a ProfileStoreTrackingService that each control creates for itself. When
 * IsAutomaticSendTrackingData is true the request is sent at the end of OnLoad; when it is false,
 * the page must call Track itself after OnLoad has mapped the data.
 */
using System;
using System.ComponentModel;
using System.Web.UI;

namespace Jallavik.Cms.Controls.ProfileStore
{
  [ToolboxData("<{0}:ProfileStorePageViewTracking runat=server></{0}:ProfileStorePageViewTracking>")]
  [DefaultProperty("")]
  public class ProfileStorePageViewTracking : EkWebControl
  {
    private ProfileStoreTrackingService _trackingService;

    [Category("Profile Store")]
    [DefaultValue(TrackingType.Other)]
    public TrackingType TrackingType { get; set; }

    [Category("Profile Store")]
    public string CustomTrackingType { get; set; }

    [Category("Profile Store")]
    public string Value { get; set; }

    [Category("Profile Store")]
    public string PageUri { get; set; }

    [Category("Profile Store")]
    public string PageTitle { get; set; }

    [Category("Profile Store")]
    public EPiServer.Profiles.Core.UserData User { get; set; }

    [Category("Profile Store")]
    public DateTime? EventTime { get; set; }

    [Category("Profile Store")]
    public object Payload { get; set; }

    [Category("Profile Store")]
    public string RemoteAddress { get; set; }

    [Category("Profile Store")]
    [DefaultValue(true)]
    public bool IsAutomaticSendTrackingData { get; set; }

    public ProfileStorePageViewTracking()
    {
      // DefaultValue attributes only inform designers and serializers, so the runtime defaults are
      // set here to match them.
      this.TrackingType = TrackingType.Other;
      IsAutomaticSendTrackingData = true;
      _trackingService = new ProfileStoreTrackingService();
    }

    /// <summary>
    /// Sends whatever the service last mapped; with automatic sending on, calling it after OnLoad
    /// sends a second time.
    /// </summary>
    public void Track()
    {
      _trackingService.SendTrackingRequest();
    }

    protected override void OnLoad(EventArgs e)
    {
        base.OnLoad(e);

        // Property values are read at this point, so assigning a property after OnLoad does not
        // change the mapped request.
        _trackingService.MapTrackingData(
          new ProfileStoreTrackingRequest
          {
            TrackingType = this.TrackingType,
            CustomTrackingType = CustomTrackingType,
            Value = Value,
            PageUri = PageUri,
            PageTitle = PageTitle,
            User = User,
            EventTime = EventTime,
            Payload = Payload,
            RemoteAddress = RemoteAddress
          },
          Page
        );

        if (IsAutomaticSendTrackingData)
        {
            _trackingService.SendTrackingRequest();
        }
    }
  }
}
