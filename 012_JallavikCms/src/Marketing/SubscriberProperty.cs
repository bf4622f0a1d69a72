/*
 * Subscriber fields, numbered from Id at zero to Active at fifteen. Inserting a member shifts the
 * number of every member after it.
 */
namespace Jallavik.Cms.Marketing
{
    public enum SubscriberProperty
    {
        Id, 
        FirstName, 
        LastName, 
        Email, 
        SubscriberType, 
        IPAddress, 
        DateSubscribed, 
        DateValidationEmailSent, 
        DateLastEmailed, 
        ValidationCode, 
        IsValidated, 
        HardBounces, 
        SoftBounces, 
        ProviderUniqueId, 
        ProviderName, 
        Active
    }
}
