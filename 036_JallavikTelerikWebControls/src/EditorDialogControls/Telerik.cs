/*
 * Code-behind classes for the editor's dialogs, each derived from BaseDialogControl or
 * BaseBrowserControl; most add nothing and take all their behavior from those bases.
 * DocumentManager adds client script built from the FileFilters dialog parameter. Help loads a
 * user control chosen by Language. SetCellProperties hands its DialogParameters to an embedded
 * cell-properties control. FlashManager and MediaManager attach an empty Page_Load handler during
 * OnInit.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Xml.Xsl;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Security.Cryptography;
using System.Text;
using System.Resources;
using System.Web.Caching;
using Jallavik.Telerik.WebControls.RadEditorUtils;




namespace Jallavik.Telerik.WebControls.EditorDialogControls
{
	#region Dialogs
	
	#region AboutDialog
	public class AboutDialog : BaseDialogControl
	{
	}
	#endregion

		#region DocumentManager
	public class DocumentManager : BaseBrowserControl
	{
		protected override string GetAdditionalJavaScript() 
		{
			System.Text.StringBuilder re = new System.Text.StringBuilder();
			// Joins the FileFilters array into one comma-separated string literal, which the
			// script splits back into an array; e.g. {"*.doc","*.pdf"} gives var documentFilters =
			// '*.doc,*.pdf'.split(',');. A filter that itself contains a comma would come apart
			// into two entries on the client.
			re.AppendFormat("var documentFilters = '{0}'.split(',');", string.Join(",", DialogParameters["FileFilters"] as string[]));
			return re.ToString();
		}
	}
	#endregion

	#region FindAndReplace
	public class FindAndReplace : BaseDialogControl
	{
	}
	#endregion

		#region FlashManager
	public class FlashManager : BaseBrowserControl
	{
		private string[] GetContentTypes() {return new string[] {"application/x-shockwave-flash"};}

		#region Lifecycle

		override protected void OnInit(EventArgs e)
		{
			InitializeComponent();
			base.OnInit(e);			
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void Page_Load(object sender, System.EventArgs e)
		{
		}
	}
	#endregion

		#region Help
	public class Help : BaseDialogControl
	{
		#region Controls

		protected PlaceHolder  LocalizedHelp;
		#endregion

		#region Methods

		protected override void OnLoad(System.EventArgs e)
		{
			base.OnLoad(e);
			// The path is relative to this control and varies only by Language; e.g. Language "de"
			// loads ../Localization/de/Help.ascx into the LocalizedHelp placeholder.
			LocalizedHelp.Controls.Add(LoadControl(string.Format("../Localization/{0}/Help.ascx", Language))); 
		}

		#endregion
	}
	#endregion

		#region LinkManager
	public class LinkManager : BaseDialogControl 
	{
	}
	#endregion

		#region MediaManager
	public class MediaManager : BaseBrowserControl
	{
		#region Lifecycle
		private string[] GetContentTypes() {return new string[] {};}

		override protected void OnInit(EventArgs e)
		{
			InitializeComponent();
			base.OnInit(e);			
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void Page_Load(object sender, System.EventArgs e)
		{
		}
	}
	#endregion
	
		#region MozillaPasteHelperDlg
	public class MozillaPasteHelperDlg : BaseDialogControl
	{
	}
	#endregion

		#region PageProperties
	public class PageProperties : BaseDialogControl
	{
	}
	#endregion

		#region SetCellProperties
	public class SetCellProperties : BaseDialogControl
	{
		#region Controls

		protected Jallavik.Telerik.WebControls.EditorControls.CellPropertiesControl theCellPropertiesControl; 
		#endregion

		#region Methods

		protected override void OnLoad(System.EventArgs e)
		{
			base.OnLoad (e);

			// theCellPropertiesControl is a protected field, so ASP.NET fills it from the control
			// with that ID in the dialog's markup; if no such control exists, the field stays null
			// and this line throws.
			theCellPropertiesControl.DialogParameters = DialogParameters;
		}
		
		#endregion
	}
	#endregion

		#region SetSvgProperties
	public class SetSvgProperties : BaseDialogControl
	{
		#region Controls

		protected Jallavik.Telerik.WebControls.EditorControls.SvgPropertiesControl theSvgPropertiesControl; 
		#endregion
	}
	#endregion
	#endregion
}
