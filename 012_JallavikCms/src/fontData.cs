/*
 * Serializable pairing of a numeric font id with a font face name, both exposed as plain get/set
 * properties.
 */
using System;
namespace Jallavik.Cms
{
    [Serializable()]
    public class FontData
    {

        private long m_intFontId;

        public long Id
        {
            get
            {
                return m_intFontId;
            }
            set
            {
                m_intFontId = value;
            }
        }

        /// <summary>
        /// Has no initializer, so Face is null until it is set.
        /// </summary>
        private string m_strFontFace;

        public string Face
        {
            get
            {
                return m_strFontFace;
            }
            set
            {
                m_strFontFace = value;
            }
        }
    }
}
