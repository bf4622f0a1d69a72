/*
 * Contract for any object that carries a settable error message string.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
	public interface IErrorMessage
	{
		string ErrorMessage { get; set; }
	}
}
