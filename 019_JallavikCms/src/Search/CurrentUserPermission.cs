using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Specifies that the current user is required to access the target resource.
    /// </summary>
    [Serializable, DataContract]
    public class CurrentUserPermission : Permission
    {
        /// <summary>
        /// Authenticate  for current user
        /// </summary>
        /// <param name="handler">IAuthenticationHandler</param>
        public override void Authenticate(IAuthenticationHandler handler)
        {
            // Double dispatch: the handler chooses its Handle overload from this type, the current
            // user permission.
            handler.Handle(this);
        }
    }
}
