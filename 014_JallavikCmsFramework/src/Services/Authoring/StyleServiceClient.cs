/*
 * Exposes style add, update, delete, single fetch and criteria listing by forwarding each call to
 * the ServiceInstance of the ServiceClient base. The base is built from the StyleService.svc name
 * and, optionally, an authentication token. Every method wraps its single service call in
 * try/finally, so CloseService runs whether the call returns or throws.
 */
namespace Jallavik.Cms.Framework.Services.Authoring
{
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings.Authoring;

    using Microsoft.Practices.Unity;

    public class StyleServiceClient : ServiceClient<IStyleManager>, IStyleManager
    {
        /// <summary>
        /// Unity's InjectionConstructor attribute makes the container use this parameterless
        /// constructor, so container-resolved instances are built without an authentication token
        /// argument.
        /// </summary>
        [InjectionConstructor]
        public StyleServiceClient()
            : base("StyleService.svc")
        {
        }

        public StyleServiceClient(string authenticationToken)
            : base("StyleService.svc", authenticationToken)
        {
        }
        
        public StyleData Add(StyleData data)
        {
            try
            {
                StyleData result = this.ServiceInstance.Add(data);
                // Copies the service-assigned Id back onto the caller's object, so the caller's
                // own instance holds the new Id as well as the returned one; a null result would
                // throw here, and CloseService still runs.
                data.Id = result.Id;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        public StyleData Update(StyleData sData)
        {
            try
            {
                return this.ServiceInstance.Update(sData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Delete(long id)
        {
            try
            {
                this.ServiceInstance.Delete(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        public StyleData GetItem(long id)
        {
            try
            {
                return this.ServiceInstance.GetItem(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<StyleData> GetList(StyleCriteria criteria)
        {
            try
            {
                return this.ServiceInstance.GetList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }
    }

}
