/*
 * Custom field attributes, the keys for the Criteria that ICustomField.GetList takes.
 */
using System;

namespace Jallavik.Cms.Marketing
{
    public enum CustomFieldProperty
    {
        Id, 
        Name, 
        ValueType, 
        DisplayValueType, 
        Required, 
        ObjectType, 
        ValidationType, 
        ValidationMsg, 
        PersonalizationToken, 
        DefaultValue
    }
}
