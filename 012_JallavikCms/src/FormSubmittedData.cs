using System;
namespace Jallavik.Cms
{

	/// <summary>
	/// Summary description for FormSubmitted.
	/// </summary>
	[Serializable()]
	public class FormSubmittedData:CmsData<FormSubmittedData>
    {
		/// <summary>
		/// This field is never read; FormDataID reads and writes the base Id instead.
		/// </summary>
		private long m_nFormDataID = -1;
        /// <summary>
        /// The field ahving been replaced with `Id` from the base type, remains here for contract compatibility only
        /// </summary>
		public long FormDataID
		{
			get 
			{
			    return Id;
			}
			set
			{
			    Id = value;
			}
		}

        /// <summary>
        /// A new entry is stamped with the UTC time at which the object is constructed, not the
        /// local time.
        /// </summary>
        private DateTime m_dtDateSubmitted = DateTime.UtcNow;
		public DateTime DateSubmitted
		{
			get {return this.m_dtDateSubmitted;}
			set {this.m_dtDateSubmitted = value;}
        }

		private long m_nUserId;
		public long UserId
		{
			get {return this.m_nUserId;}
			set {this.m_nUserId = value;}
        }

		private UserData m_objUser;
		public UserData UserInfo
		{
			get {return this.m_objUser;}
			set {this.m_objUser = value;}
        }

        /// <summary>
        /// DataItems starts as null, not an empty array, so readers must check for null before
        /// iterating.
        /// </summary>
        private FormFieldDataItem[] m_aryDataItems;
        public FormFieldDataItem[] DataItems
		{
			get {return this.m_aryDataItems;}
			set {this.m_aryDataItems = value;}
        }

        public long FormId { get; set; }
    }
}
