/*
 * Carries the inputs for one form request: the form id and language, posted values,
 * search-highlight parameters, optional pre-fill values and the field list that describes the
 * form. Only PostBackType, IsPoll, AutoFill and FieldPost have explicit starting values; the
 * collections and arrays start null, so readers must check them before use.
 */
using System;
using System.Collections.Specialized;
using Microsoft.VisualBasic;
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
    [Serializable()]
    public class FormRequestData
    {
        private long m_intId;
        private int m_intLanguage;
        private NameValueCollection m_nvcData;
        private bool m_bTagReqd;
        /// <summary>
        /// Collection here is the Microsoft.VisualBasic one, whose items are indexed from 1.
        /// </summary>
        private Collection m_cHighlightParams;
        /// <summary>
        /// Starts at the Default member of DefaultOrBool rather than an explicit true or false.
        /// </summary>
        private EkEnumeration.DefaultOrBool m_ePostback = EkEnumeration.DefaultOrBool.Default;
        private bool m_bPoll = false;
        private FormFieldDataItem[] m_fdi;
        private FormFieldList m_fl;
        private string m_strFieldPost = "";
        private bool m_bAutoFill = false;

        public long Id { get { return m_intId; } set { m_intId = value; } }
        public int Language { get { return m_intLanguage; } set { m_intLanguage = value; } }
        public bool TagRequired { get { return m_bTagReqd; } set { m_bTagReqd = value; } }
        public NameValueCollection PostBackData { get { return m_nvcData; } set { m_nvcData = value; } }
        public Collection SearchHighlightParam { get { return m_cHighlightParams; } set { m_cHighlightParams = value; } }
        public EkEnumeration.DefaultOrBool PostBackType { get { return m_ePostback; } set { m_ePostback = value; } }
        public bool IsPoll { get { return m_bPoll; } set { m_bPoll = value; } }
        public FormFieldDataItem[] PreFillFielddata { get { return m_fdi; } set { m_fdi = value; } }
        public FormFieldList FieldList { get { return m_fl; } set { m_fl = value; } }
        public string FieldPost { get { return m_strFieldPost; } set { m_strFieldPost = value; } }
        public bool AutoFill { get { return m_bAutoFill; } set { m_bAutoFill = value; } }

    } //Jallavik:Cms:FormRequestData
} //namespace Jallavik
