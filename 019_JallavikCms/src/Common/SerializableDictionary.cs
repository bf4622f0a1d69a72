using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Xml;

namespace Jallavik.Cms.Common
{
    /// <summary>
    /// A dictionary that XmlSerializer can write and read; derived classes write and read the
    /// pairs (ReadXml, WriteXml).
    /// </summary>
    [Serializable]
    public abstract class SerializableDictionary<TKey, TValue> : Dictionary<TKey, TValue>
    {
        protected SerializableDictionary()
            : base() { }

        protected SerializableDictionary(SerializationInfo info, StreamingContext context)
            : base(info, context) { }

        public abstract void ReadXml(XmlReader reader);

        public abstract void WriteXml(XmlWriter writer);
    }
}
