/*
 * Fields of a subscriber's custom-field value, numbered zero to six as listed.
 */
namespace Jallavik.Cms.Marketing
{
    public enum SubscriberCustomFieldProperty
    {
        Id, 
        CustomFieldId, 
        SubscriberId, 
        ObjectType, 
        ContentLanguage, 
        Value, 
        CustomFieldName
    }
}
