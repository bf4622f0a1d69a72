/*
 * Locale fields, numbered zero to thirteen as listed. Because the enum is Serializable, reordering
 * members changes the numeric values serialized data may hold.
 */
namespace Jallavik.Cms.Localization
{
    using System;

    [Serializable()]
    public enum LocaleProperty
    {
        Id, 
        LCID, 
        Enabled, 
        SiteEnabled, 
        EnglishName, 
        NativeName, 
        Direction, 
        Loc, 
        Culture, 
        UICulture, 
        LangCode, 
        XmlLang, 
        FlagFile, 
        FallbackId
    }
}
