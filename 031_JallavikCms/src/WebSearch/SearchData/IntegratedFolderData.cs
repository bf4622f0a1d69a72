/*
 * Describes a file-system folder to bring into search: which directory, whether to descend into
 * subdirectories, which files and directories to skip or include, and a user name and password for
 * reaching it. The list-valued settings are single comma-separated strings. By default the object
 * recurses and excludes binaries, source files and a fixed set of site directories.
 */
namespace Jallavik.Cms.WebSearch.SearchData
{
    public class IntegratedFolderData
    {
        private int m_intTypeId;
        private string m_strDirectoryName = "";
        /// <summary>
        /// Comma-separated wildcard patterns. A new instance excludes executables, libraries, and
        /// C# or VB source and code-behind files unless the caller replaces the whole string.
        /// </summary>
        private string m_strExcludeFiles = "*.exe,*.dll,*.aspx.cs,*.ascx.cs,*.aspx.vb,*.ascx.vb,*.cs,*.vb";
        private string m_strIncludeFiles = "";
        private bool m_bRecursive = true;
        private string m_absolutePath = "";
        /// <summary>
        /// Comma-separated directory names, not patterns. Assigning ExcludeDirs replaces this
        /// default list rather than adding to it.
        /// </summary>
        private string m_strExcludeDirs = "WorkArea,Assets,PrivateAssets,App_Code,App_WebReferences,Developer,images,js,StarterApps,xmlfiles,AssetManagement,bin,uploadedfiles,uploadedimages,TellaraSyncStatus";
        private string m_UserName = "";
        private string m_Password = "";
        public int TypeId
        {
            get { return m_intTypeId; }
            set { m_intTypeId = value; }
        }
        public string DirectoryName
        {
            get { return m_strDirectoryName; }
            set { m_strDirectoryName = value; }
        }
        public string ExcludeFiles
        {
            get { return m_strExcludeFiles; }
            set { m_strExcludeFiles = value; }
        }
        public string IncludeFiles
        {
            get { return m_strIncludeFiles; }
            set { m_strIncludeFiles = value; }
        }
        public string AbsolutePath
        {
            get { return m_absolutePath; }
            set { m_absolutePath = value; }
        }
        public bool Recursive
        {
            get { return m_bRecursive; }
            set { m_bRecursive = value; }
        }
        
        public string ExcludeDirs
        {
            get { return m_strExcludeDirs; }
            set { m_strExcludeDirs = value; }
        }
        public string UserName
        {
            get { return m_UserName; }
            set { m_UserName = value; }
        }
        public string Password
        {
            get { return m_Password; }
            set { m_Password = value; }
        }
    }
}
