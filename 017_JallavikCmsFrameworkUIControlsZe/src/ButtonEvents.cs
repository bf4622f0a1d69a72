#pragma warning disable 1591
using System;
using System.ComponentModel;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using Newtonsoft.Json;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
	#region Button Events

	/// <summary>
	/// Holds events for the Button object.
	/// </summary>
	public class ButtonEvents : WidgetPropertiesBase
	{
		#region Public Properties

		/// <summary>
		/// Getter/Setter for property Create.
		/// </summary>
		/// <remarks>
		/// <para>The Create event is triggered when the button is created.
		/// </para><para>Documentation: </para>
		/// <para><a href='http://jqueryui.com/button/#overview'>http://jqueryui.com/button/#overview</a></para>
		/// </remarks>
		[DefaultValue(null), JsonProperty(PropertyName = "create"), JsonConverter(typeof(RawStringJsonConverter))]
		public String Create { get; set; }
		#endregion
	}
	#endregion
}
#pragma warning restore 1591
