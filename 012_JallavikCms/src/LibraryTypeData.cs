/*
 * Describes one library type by id, name, extension list and relative directory; the three strings
 * start empty rather than null, and the id starts at 0.
 */
namespace Jallavik.Cms
{
	[System.Serializable()]
	public class LibraryTypeData
	{
		private long m_intId;
		private string m_strName = "";
		private string m_strExtensions = "";
		private string m_strRelativeDirectory = "";

		public long Id
		{
			get
			{
				return m_intId;
			}
			set
			{
				m_intId = value;
			}
		}

		public string Name
		{
			get
			{
				return m_strName;
			}
			set
			{
				m_strName = value;
			}
		}
		
		public string Extensions
		{
			get
			{
				return m_strExtensions;
			}
			set
			{
				m_strExtensions = value;
			}
		}
		
		public string RelativeDirectory
		{
			get
			{
				return m_strRelativeDirectory;
			}
			set
			{
				m_strRelativeDirectory = value;
			}
		}

	}
}
