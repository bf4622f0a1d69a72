/*
 * Email fields, the keys for IEmail's GetList overload that takes Criteria<EmailProperty>.
 */
namespace Jallavik.Cms.Marketing
{
    public enum EmailProperty
    {
        TextVersion, 
        From, 
        Subject, 
        BaseURL, 
        Code, 
        ContentId, 
        ContentLanguage
    }
}
