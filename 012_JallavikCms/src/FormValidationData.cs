/*
 * Describes one validation rule for a form field: an id, a type, bounds, a message and a
 * JavaScript call.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable()]
    public class FormValidationData
    {
        private long m_intValidationId;
        private string m_strValidationType;
        /// <summary>
        /// Bounds are kept as strings, so any parsing into numbers or dates is up to the code that
        /// reads them; all fields start null.
        /// </summary>
        private string m_strMinVal;
        private string m_strMaxVal;
        private string m_strMsg;
        private string m_strJsCall;

        public long Id { get { return m_intValidationId; } set { m_intValidationId = value; } }
        public string Type { get { return m_strValidationType; } set { m_strValidationType = value; } }
        public string MinVal { get { return m_strMinVal; } set { m_strMinVal = value; } }
        public string MaxVal { get { return m_strMaxVal; } set { m_strMaxVal = value; } }
        public string Message { get { return m_strMsg; } set { m_strMsg = value; } }
        public string JsCall { get { return m_strJsCall; } set { m_strJsCall = value; } }

    } //Close FormValidationData
}
