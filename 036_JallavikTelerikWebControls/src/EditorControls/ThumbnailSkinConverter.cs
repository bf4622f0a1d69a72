/*
 * Argument types for thumbnail creation: the success type carries no data, and the failure type
 * holds the error message token passed to its constructor.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.Design;
using System.Drawing.Design;
using System.Drawing.Imaging;
using Jallavik.Telerik.WebControls.EditorControls;

namespace Jallavik.Telerik.WebControls.EditorControls
{
	public class ThumbnailCreatedEventArgs : EventArgs
	{
		public ThumbnailCreatedEventArgs() : base()
		{
		}
	}

	public class ThumbnailCreationFailedEventArgs
	{
		/// <summary>
		/// Set once in the constructor and fixed afterwards.
		/// </summary>
		public readonly string ErrorMessageToken;
		public ThumbnailCreationFailedEventArgs(string ErrorMessageToken)
		{
			this.ErrorMessageToken = ErrorMessageToken;
		}
	}
}
