/*
 * Describes a directory to be brought into the system: its name and absolute path, a type id,
 * comma-separated file patterns to include and exclude, comma-separated directory names to skip,
 * whether subdirectories are walked, and a user name and password. The properties only store
 * values, and no matching against the pattern lists happens in this class.
 */
namespace Jallavik.Cms
{
	[System.Serializable()]
	public class IntegratedFolderData
	{
		private string m_strDirectoryName = "";
		private int m_intTypeId;
		/// <summary>
		/// The exclude list starts filled with wildcard patterns while the include list starts
		/// empty; both are kept as single comma-separated strings, not split into items.
		/// </summary>
		private string m_strExcludeFiles = "*.exe,*.dll,*.aspx.cs,*.ascx.cs,*.aspx.vb,*.ascx.vb,*.cs,*.vb";
		private string m_strIncludeFiles = "";
		/// <summary>
		/// Starts as true, so subdirectories are included unless a caller turns this off.
		/// </summary>
		private bool m_bRecursive = true;
		private string m_absolutePath = "";
		private string m_strExcludeDirs = "WorkArea,Assets,PrivateAssets,App_Code,App_WebReferences,Developer,images,js,StarterApps,xmlfiles,AssetManagement,bin,uploadedfiles,uploadedimages";
		private string m_UserName = "";
		private string m_Password = "";

		public int TypeId
		{
			get
			{
				return m_intTypeId;
			}
			set
			{
				m_intTypeId = value;
			}

		}

		public string DirectoryName
		{
			get
			{
				return m_strDirectoryName;
			}
			set
			{
				m_strDirectoryName = value;
			}
		}

		public string ExcludeFiles
		{
			get
			{
				return m_strExcludeFiles;
			}
			set
			{
				m_strExcludeFiles = value;
			}
		}

		public string IncludeFiles
		{
			get
			{
				return m_strIncludeFiles;
			}
			set
			{
				m_strIncludeFiles = value;
			}
		}

		public string AbsolutePath
		{
			get
			{
				return m_absolutePath;
			}
			set
			{
				m_absolutePath = value;
			}
		}

		public bool Recursive
		{
			get
			{
				return m_bRecursive;
			}
			set
			{
				m_bRecursive = value;
			}
		}

		public string ExcludeDirs
		{
			get
			{
				return m_strExcludeDirs;
			}
			set
			{
				m_strExcludeDirs = value;
			}

		}

		public string UserName
		{
			get
			{
				return m_UserName;
			}
			set
			{
				m_UserName = value;
			}

		}

		public string Password
		{
			get
			{
				return m_Password;
			}
			set
			{
				m_Password = value;
			}

		}



	}
}
