using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Specifies that the administrator is required to access the target resource.
    /// </summary>
    [Serializable, DataContract]
    public class AdministratorPermission : Permission
    {
        /// <summary>
        /// Authenticate for administrator access
        /// </summary>
        /// <param name="handler">IAuthenticationHandler</param>
        public override void Authenticate(IAuthenticationHandler handler)
        {
            // Double dispatch: passing this typed instance lets the handler pick its Handle
            // overload for administrator permission.
            handler.Handle(this);
        }
    }
}
