/*
 * Declares add, lookup and delete operations over string paths keyed by string id.
 */
namespace Jallavik.Cms.Framework.UI.Settings.Registration
{
    public interface IRegistrationService 
    {
        void Add(string id, string path);
        string GetItem(string id);
        void DeleteAll();
        void Delete(string id);
    }
}
