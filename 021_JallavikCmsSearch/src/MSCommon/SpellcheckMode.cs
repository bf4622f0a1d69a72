/*
 * Lists the spellcheck modes On, Suggest and Off, each serialized to XML under its own member
 * name.
 */
using System;
using System.Linq.Expressions;
using System.Xml.Serialization;

namespace Jallavik.Cms.Search.MSCommon
{
    #region Enum Classes

    [Serializable]
    public enum SpellcheckMode
    {
        [XmlEnumAttribute("On")]
        On,
        [XmlEnumAttribute("Suggest")]
        Suggest,
        [XmlEnumAttribute("Off")]
        Off
    }
    #endregion
}
