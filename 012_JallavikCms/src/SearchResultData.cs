/*
 * Holds one search hit: content, library, folder and parent ids, a language, a title, a folder
 * path, a type id, a link and a teaser. Language starts at 1033, the other numbers start at 0 and
 * the strings start at null.
 */
using System;

namespace Jallavik.Cms
{
	[Serializable()]
	public class SearchResultData
	{
		private long m_intContentId;
		private long m_intLibraryId;
		private int m_intLanguage = 1033;
		private string m_strTitle;
		private long m_intFolderId;
		/// <summary>
		/// m_strPath backs the FolderPath property, and m_intType backs TypeId.
		/// </summary>
		private string m_strPath;
		private int m_intType;
		private string m_strLink;
		private long m_intParentId;
		private string m_strTeaser;

	    public long ContentId
		{
			get
			{
				return m_intContentId;
			}
			set
			{
				m_intContentId = value;
			}

		}
		public long LibraryId
		{
			get
			{
				return m_intLibraryId;
			}
			set
			{
				m_intLibraryId = value;
			}

		}
		public int Language
		{
			get
			{
				return m_intLanguage;
			}
			set
			{
				m_intLanguage = value;
			}

		}
		public long FolderId
		{
			get
			{
				return m_intFolderId;
			}
			set
			{
				m_intFolderId = value;
			}

		}
		public string Title
		{
			get
			{
				return m_strTitle;
			}
			set
			{
				m_strTitle = value;
			}

		}
		/// <summary>
		/// Nothing derives this path from FolderId; the two are set separately and are not checked
		/// against each other.
		/// </summary>
		public string FolderPath
		{
			get
			{
				return m_strPath;
			}
			set
			{
				m_strPath = value;
			}

		}
		public int TypeId
		{
			get
			{
				return m_intType;
			}
			set
			{
				m_intType = value;
			}

		}
		public string Link
		{
			get
			{
				return m_strLink;
			}
			set
			{
				m_strLink = value;
			}

		}
		public long ParentId
		{
			get
			{
				return m_intParentId;
			}
			set
			{
				m_intParentId = value;
			}

		}
		public string Teaser
		{
			get
			{
				return m_strTeaser;
			}
			set
			{
				m_strTeaser = value;
			}

		}
	}
}
