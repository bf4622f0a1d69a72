using System;
using Jallavik.Cms.BusinessObjects.Settings.Registration;
using Jallavik.Cms.Framework.UI.Settings.Registration;

namespace Jallavik.Cms.Framework.UI.Services
{
    /// <summary>
    /// The registered script and style files (id and path), kept in the site database through the
    /// ObjectFactory's registration store, which has no delete.
    /// </summary>
    public class RegistrationService : IRegistrationService
    {
        public void Add(string id, string path)
        {
            ObjectFactory.GetRegistrationServiceDal().Add(new RegistrationData(id, path));
        }

        public string GetItem(string id)
        {
            RegistrationData data = ObjectFactory.GetRegistrationServiceDal().GetItem(id);
            return data == null ? null : data.FilePath;
        }

        public void DeleteAll()
        {
            throw new NotSupportedException("The registration store keeps its files; it has no delete.");
        }

        public void Delete(string id)
        {
            throw new NotSupportedException("The registration store keeps its files; it has no delete.");
        }
    }
}
