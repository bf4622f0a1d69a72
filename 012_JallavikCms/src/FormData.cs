/*
 * Extends the content record with a form's description, mail settings, submission limits and
 * validation rules, each a plain stored property with no logic. Defaults come from field
 * initializers: StoreDataTo starts as "both", Autofill as true, the mail strings as empty, and
 * Validation as null.
 */
using System;
using Jallavik.Cms.Common;
namespace Jallavik.Cms
{
	/// <summary>
	/// Summary description for FormData.
	/// </summary>
	[Serializable()]
	public class FormData : ContentData
	{
		private string m_strDescription = "";

		public string Description
		{
			get { return m_strDescription; }
			set { m_strDescription = value; }
		}

		private string m_strStoreDataTo = "both";

		// limit number of submissions
		private bool m_limitSubmissions;
		public bool LimitSubmissions
		{
			get { return m_limitSubmissions; }
			set { m_limitSubmissions = value; }
        }

        /// <summary>
        /// Nullable and separate from LimitSubmissions; nothing here links the two, so the limit
        /// flag may be set while the count is still null.
        /// </summary>
        public System.Nullable<int> AllowedNumberOfSubmissions { get; set; }

		public string StoreDataTo
		{
			get { return m_strStoreDataTo; }
			set { m_strStoreDataTo = value; }
		}

		private bool m_bAutofill = true;
		public bool Autofill
		{
			get { return m_bAutofill; }
			set { m_bAutofill = value; }
		}
		private string m_strFrom = "";
		/// <summary>
		/// Reads and writes m_strTo, declared further down; field order within a class does not
		/// affect this.
		/// </summary>
		public string MailTo
		{
			get { return m_strTo; }
			set { m_strTo = value; }
		}
		public string MailFrom
		{
			get { return m_strFrom; }
			set { m_strFrom = value; }
		}

		private string m_strSubject = "";
		public string MailSubject
		{
			get { return m_strSubject; }
			set { m_strSubject = value; }
		}
		private string m_strCc = "";
		private string m_strPreamble = "";
		public string MailPreamble
		{
			get { return m_strPreamble; }
			set { m_strPreamble = value; }
		}
		private string m_strTo = "";
		public string MailCc
		{
			get { return m_strCc; }
			set { m_strCc = value; }
		}

        private int m_bSendXmlPacket;
		/// <summary>
		/// Stored as an int, not a bool, and 0 until set.
		/// </summary>
		public int SendXmlPacket
		{
			get { return m_bSendXmlPacket; }
			set { m_bSendXmlPacket = value; }
		}

        private FormValidationData[] m_objValidation;
        public FormValidationData[] Validation
		{
			get { return m_objValidation; }
			set { m_objValidation = value; }
        }

        private string m_strPollrevision = "";
        public string PollRevision
		{
            get { return m_strPollrevision; }
            set { m_strPollrevision = value; }
        }

        public bool CreateSubscriber { get; set; }
        public bool UpdateSubscriber { get; set; }
        public string EmailMessage { get; set; }
	}
}
