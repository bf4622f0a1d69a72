/*
 * Links a content id and language id to an xml id and a template id; the first three start at 0,
 * while TemplateID starts at -1.
 */
using System;
namespace Jallavik.Cms
{
    [Serializable()]
    public class MultiConfigData
    {

        private long _ContentID;
        private int _LanguageID;
        private long _XmlID;

        public long ContentID
        {
            get
            {
                return _ContentID;
            }
            set
            {
                _ContentID = value;
            }
        }

        public int LanguageID
        {
            get
            {
                return _LanguageID;
            }
            set
            {
                _LanguageID = value;
            }
        }

        public long XmlID
        {
            get
            {
                return _XmlID;
            }
            set
            {
                _XmlID = value;
            }
        }

        /// <summary>
        /// This backing field is declared beside its property and is the only one in the class with
        /// a non-zero initializer.
        /// </summary>
        private long _TemplateID = -1;
        public long TemplateID
        {
            get
            {
                return _TemplateID;
            }
            set {
                _TemplateID = value;
            }
        }

    }

}
