/*
 * Pairs a form field name with a value of any type; FieldName starts as an empty string and
 * DataValue as null.
 */
using System;
using System.Xml.Serialization;

namespace Jallavik.Cms
{
    [Serializable()]
    public class FormFieldDataItem
    {
        private string m_strFieldName = "";
        private object m_objDataValue = null;

        public string FieldName { get { return m_strFieldName; } set { m_strFieldName = value; } }
        public object DataValue { get { return m_objDataValue; } set { m_objDataValue = value; } }
    }
}
