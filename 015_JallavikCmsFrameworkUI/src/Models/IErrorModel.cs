/*
 * Model contract carrying a settable error message string.
 */
namespace Jallavik.Cms.Framework.UI.Models
{
	public interface IErrorModel
	{
		string Error { get; set; }
	}
}
