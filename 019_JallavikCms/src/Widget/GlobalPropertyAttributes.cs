using System;

namespace Jallavik.Cms.Widget
{
	/// <summary>
	/// Flags enum representing the concrete field types for Global Property values.
	/// </summary>
	[Flags]
	public enum GlobalPropertyAttributes
	{
		/// <summary>
		/// The default GlobalProperty value.
		/// </summary>
		Normal = 0,

		/// <summary>
		/// An attribute for 'important' fields.
		/// </summary>
		PasswordField = 1,
	}
}
