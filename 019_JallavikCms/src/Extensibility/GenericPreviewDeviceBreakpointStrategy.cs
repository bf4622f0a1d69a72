namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Mobile;
    using Jallavik.Cms.Settings.Mobile;
    using System.Collections.Generic;

    /// <summary>
    /// This strategy seeks to ensure that a breakpoint has a preview
    /// for each template device.
    /// </summary>
    public class GenericPreviewDeviceBreakpointStrategy : DeviceBreakpointStrategy
    {
        /// <summary>
        /// The device preview manager.
        /// </summary>
        private IDevicePreviewManager previews;

        /// <summary>
        /// Initializes a new instance of the GenericPreviewDeviceBreakpointStrategy class.
        /// </summary>
        public GenericPreviewDeviceBreakpointStrategy()
        {
            // Templates are read once here; templates added later are not seen by this instance.
            this.TemplateDevices = this.Previews.GetTemplates();
        }

        /// <summary>
        /// Gets the preview manager instance.
        /// </summary>
        protected IDevicePreviewManager Previews
        {
            get
            {
                if (this.previews == null)
                {
                    this.previews = Jallavik.Cms.ObjectFactory.GetDevicePreviewManager();
                }

                return this.previews;
            }
        }

        /// <summary>
        /// Gets or sets the template devices.
        /// </summary>
        protected List<DevicePreviewTemplateData> TemplateDevices { get; set; }

        /// <summary>
        /// This method adds preview devices matching the new breakpoint.
        /// </summary>
        /// <param name="breakpoint">The breakpoint that was created.</param>
        public override void OnAfterAddDeviceBreakpoint(DeviceBreakpointData breakpoint)
        {
            DevicePreviewData preview = null;
            DevicePreviewTemplateData template = null;

            // Each template gives one new preview for the breakpoint.
            for (int i = 0; i < this.TemplateDevices.Count; i++)
            {
                template = this.TemplateDevices[i];

                preview = new DevicePreviewData();

                preview.Brand = template.Brand;
                // The copy takes every template field, then points at the new breakpoint and
                // records its template.
                preview.BreakpointId = breakpoint.Id;
                preview.EnabledPreview = template.EnabledPreview;
                preview.HasLandscape = template.HasLandscape;
                preview.Height = template.Height;
                preview.ImagePath = template.ImagePath;
                preview.Os = template.Os;
                preview.TemplateId = template.Id;
                preview.ThumbnailPath = template.ThumbnailPath;
                preview.UserAgent = template.UserAgent;
                preview.ViewportHeight = template.ViewportHeight;
                preview.ViewportOffsetX = template.ViewportOffsetX;
                preview.ViewportOffsetY = template.ViewportOffsetY;
                preview.ViewportWidth = template.ViewportWidth;
                preview.Width = template.Width;
                // The model name includes the breakpoint name, so renaming a breakpoint needs the
                // update handler.
                preview.Model = this.GetModelName(template, breakpoint);

                // Runs after the copy because scaling reads the template values now held in the
                // preview itself.
                this.ScaleDevicePreviewDimensions(preview, breakpoint.Width);

                this.Previews.Add(preview);
            }

            base.OnAfterAddDeviceBreakpoint(breakpoint);
        }

        /// <summary>
        /// Deletes the preview devices associated with the given breakpoint.
        /// </summary>
        /// <param name="id">The deleted breakpoint id.</param>
        public override void OnBeforeDeleteDeviceBreakpoint(long id)
        {
            // Previews are found per template, so only previews made from a current template are
            // deleted.
            foreach (var template in this.TemplateDevices)
            {
                var children = this.Previews.GetList(id, template.Id);

                children.ForEach(d =>
                {
                    this.Previews.Delete(d.Id);
                });
            }

            // Previews are removed before the base delete runs.
            base.OnBeforeDeleteDeviceBreakpoint(id);
        }

        /// <summary>
        /// Ensures that the associated devices display the correct name.
        /// </summary>
        /// <param name="breakpoint">The breakpoint.</param>
        public override void OnAfterUpdateDeviceBreakpoint(DeviceBreakpointData breakpoint)
        {
            foreach (var template in this.TemplateDevices)
            {
                this.Previews.GetList(breakpoint.Id, template.Id).ForEach(preview =>
                {
                    bool shouldUpdate = false;

                    // Rebuilt every time so a renamed breakpoint or template model shows up in the
                    // preview name.
                    string expectedModelName = this.GetModelName(template, breakpoint);

                    if (!expectedModelName.Equals(preview.Model))
                    {
                        preview.Model = expectedModelName;
                        shouldUpdate = true;
                    }

                    // Scales from the template rather than the stored preview, so repeated resizes
                    // do not compound rounding.
                    if (breakpoint.Width != preview.ViewportWidth)
                    {
                        this.ScaleDevicePreviewDimensions(preview, breakpoint.Width, template);
                        shouldUpdate = true;
                    }

                    // A save happens only when the name or size changed.
                    if (shouldUpdate)
                    {
                        this.Previews.Update(preview);
                    }
                });
            }

            base.OnAfterUpdateDeviceBreakpoint(breakpoint);
        }

        /// <summary>
        /// Gets the name of the model.
        /// </summary>
        /// <param name="template">The template.</param>
        /// <param name="breakpoint">The breakpoint.</param>
        /// <returns>The preview model name.</returns>
        private string GetModelName(DevicePreviewTemplateData template, DeviceBreakpointData breakpoint)
        {
            // Template model and breakpoint name with one space between, e.g. "Phone" and "Wide"
            // give "Phone Wide"; an empty model gives just the breakpoint name.
            return string.Format("{0}{1}{2}",
                    template.Model,
                    string.IsNullOrEmpty(template.Model) ? string.Empty : " ",
                    breakpoint.Name);
        }

        /// <summary>
        /// Scales the preview dimensions using current template width.
        /// </summary>
        /// <param name="preview">The preview to update.</param>
        /// <param name="viewportWidth">The new viewport width.</param>
        private void ScaleDevicePreviewDimensions(DevicePreviewData preview, int viewportWidth)
        {
            // The preview acts as its own base, so it must still hold the template's sizes when
            // this is called.
            this.ScaleDevicePreviewDimensions(preview, viewportWidth, preview);
        }

        /// <summary>
        /// Scales the preview dimensions using the provided template width.
        /// </summary>
        /// <param name="preview">The preview to update.</param>
        /// <param name="viewportWidth">The new viewport width.</param>
        /// <param name="template">The base template.</param>
        private void ScaleDevicePreviewDimensions(DevicePreviewData preview, int viewportWidth, DevicePreviewTemplateData template)
        {
            // Ratio of new to template viewport width, e.g. 768 / 320 = 2.4.
            var ratio = viewportWidth / (double)template.ViewportWidth;

            // Set after the ratio so the base width is read before it is overwritten.
            preview.ViewportWidth = viewportWidth;
            // Each size is multiplied and truncated toward zero, e.g. 568 * 2.4 = 1363.2 gives
            // 1363.
            preview.Height = (int)(template.Height * ratio);
            preview.ViewportHeight = (int)(template.ViewportHeight * ratio);
            preview.ViewportOffsetX = (int)(template.ViewportOffsetX * ratio);
            preview.ViewportOffsetY = (int)(template.ViewportOffsetY * ratio);
            preview.Width = (int)(template.Width * ratio);
        }
    }
}
