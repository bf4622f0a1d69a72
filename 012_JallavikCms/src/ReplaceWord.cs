/*
 * Describes one word replacement rule: its old and new text, its language and the folders it
 * applies to.
 */
using System;

namespace Jallavik.Cms
{

	/// <summary>
	/// Summary description for ReplaceWord.
	/// </summary>
	[Serializable()]
	public class ReplaceWord
	{
		private Int64 m_iID;
		/// <summary>
		/// Read-only; SetID is the only way to change it, and it starts at 0.
		/// </summary>
		public long ID
		{
			get
			{
				return m_iID;
			}
		}
		public FolderData[] AppliesTo
		{
			get { return m_aAppliesTo; }
			set { m_aAppliesTo = value; }
		}
		public void SetID(Int64 id)
		{
			m_iID = id;
		}
		/// <summary>
		/// Starts as an empty array, not null.
		/// </summary>
		private FolderData[] m_aAppliesTo = new FolderData[0];
		public String OldWord="";
		public String NewWord="";
		public Int32 LanguageID;
		public String LanguageName="";
		public bool IsRegex;
		public bool IsEmoticon;
        #region Constructors
        public ReplaceWord() { }
        #endregion

    }
}
