using System;
using System.Drawing.Imaging;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Xml.Xsl;
using System.ComponentModel.Design;
using System.Web.Security;
using System.Security.Cryptography;
using System.Resources;

namespace Jallavik.Telerik.WebControls
{
	/// <summary>
	/// Event data for a file-browser item. Path, IsDirectory and FileType are fixed at
	/// construction. Handlers may rename the item through Name or set Cancel to stop the operation.
	/// </summary>
	public class FileBrowserEventArgs : System.EventArgs
	{

		#region Fields

		private string _path;
		private string _name;

		private bool _cancel;
		private bool _isDirectory;
		private EditorFileTypes _fileType;
		#endregion

		#region Properties

		/// <summary>
		/// Gets the directory path relative to the VPP.
		/// </summary>
		/// <value>The directory.</value>
		public string Path
		{
			get
			{
				return  _path;
			}
		}

		/// <summary>
		/// The current file name.
		/// </summary>
		public string  Name
		{
			get
			{
				return _name;
			}
			set
			{
				_name = value;
			}
		}

		/// <summary>
		/// Cancels the operation.
		/// </summary>
		public bool Cancel
		{
			get
			{
				return _cancel;
			}
			set
			{
				_cancel = value;
			}
		}

		/// <summary>
		/// Is the currently selected file a directory?
		/// </summary>
		public bool IsDirectory
		{
			get
			{
				return _isDirectory;
			}
		}

		/// <summary>
		/// The current file type according to an EditorFileTypes enumeration.
		/// </summary>
		public EditorFileTypes FileType
		{
			get
			{
				return _fileType;
			}
		}
		#endregion

		#region Lifecycle

		public FileBrowserEventArgs(string path, string name, bool isDirectory, EditorFileTypes fileType)
		{
			_path = path;
			_name = name;
			// Every event starts uncancelled, so the operation proceeds unless a handler sets
			// Cancel.
			_cancel = false;
			_isDirectory = isDirectory;
			_fileType	= fileType;
		}
		#endregion
	}
}
