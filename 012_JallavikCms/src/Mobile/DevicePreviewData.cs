namespace Jallavik.Cms.Mobile
{
    /// <summary>
    /// Represents a breakpoint's supported devices.
    /// </summary>
    public class DevicePreviewData : DevicePreviewTemplateData
    {
		/// <summary>
		/// Gets or sets the breakpoint identifier.
		/// </summary>
		/// <value>The breakpoint identifier.</value>
		public long BreakpointId { get; set; }

        /// <summary>
        /// Gets or sets the template identifier.
        /// </summary>
        /// <value>The template identifier.</value>
        public long TemplateId { get; set; }
    }
}
