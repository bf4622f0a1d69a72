/*
 * Holds one pipeline stage: its id, name and integer sequence, stored as plain values.
 */
using System;

namespace Jallavik.Cms.Commerce
{
    [Serializable]
    public class PipelineStageData
    {
        #region internals

        private long m_id;
        private string m_statusname = "";
        private int m_sequence;

        #endregion

        #region accessors

        public long StatusId
        {
            get { return (this.m_id); }
            set { this.m_id = value; }
        }

        public string Name
        {
            get { return (this.m_statusname); }
            set { this.m_statusname = value; }
        }

        /// <summary>
        /// No ordering or uniqueness is enforced here; Sequence is whatever the caller assigns.
        /// </summary>
        public int Sequence
        {
            get { return (this.m_sequence); }
            set { this.m_sequence = value; }
        }

        #endregion
    }
}
