/*
 * Message type fields Id, Scope and Name, valued zero to two.
 */
namespace Jallavik.Cms.Messaging
{
    public enum CmsMessageTypeProperty
    {
        Id, 
        Scope, 
        Name
    }
}
