using Jallavik.Cms.Common;

namespace Jallavik.Cms.Common
{
    /// <summary>
    /// DeviceDataInterface properties.
    /// </summary>
    public enum DevicePreviewProperty
    {
        /// <summary>
        /// Sort fields for device previews. Members are alphabetical, so inserting one shifts the
        /// numeric value of every member after it.
        /// </summary>
        Brand, // The phone's brand.
        BreakpointId, // The breakpoint ID.
        Enabled, // If true, then this device is enabled.
        HasLandscape, // If we have a landscape file.
        Height, // The height.
        Id, // The ID.
        ImagePath, // The full path to the thumbnail.
        Model, // The model.
        Os, // The operating system.
        TemplateId, // The template ID.
        ThumbnailPath, // The full path to the thumbnail.
        UserAgent, // The associated user agent.
        ViewportHeight, // The height of the viewport.
        ViewportWidth, // The width of the viewport.
        ViewportOffsetX, // The X coordinate of the viewport.
        ViewportOffsetY, // The y coordinate of the viewport.
        Width, // The width.
        IsTemplate, // If true, then this preview is a template's.
        // Other names callers use for the same properties (the device table's column names).
        DeviceEnableSw = Enabled,
        DeviceLandscapeSw = HasLandscape,
        DeviceHeight = Height,
        DevicePreviewDeviceId = Id,
        DeviceImgPath = ImagePath,
        DeviceModel = Model,
        DeviceOs = Os,
        DevicePreviewTemplateId = TemplateId,
        DeviceThumbPath = ThumbnailPath,
        DeviceUserAgent = UserAgent,
        FrameHeight = ViewportHeight,
        FrameWidth = ViewportWidth,
        FrameOffsetX = ViewportOffsetX,
        FrameOffsetY = ViewportOffsetY,
        WebBrowserWidth = Width,
    }
}
