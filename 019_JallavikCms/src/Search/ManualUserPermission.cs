using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Describes permissions where access control considers a passed-in user identifier as authenticating user.
    /// </summary>
    [Serializable]
    [DataContract]
    public class ManualUserPermission : Permission
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ManualUserPermission"/> class.
        /// </summary>
        /// <param name="userId">The user identifier.</param>
        public ManualUserPermission(long userId)
        {
            // The id is stored as given; nothing here checks that the user exists.
            UserId = userId;
        }

        /// <summary>
        /// Gets or sets the user identifier.
        /// </summary>
        /// <value>
        /// The user identifier.
        /// </value>
        [DataMember]
        public long UserId { get; set; }

        /// <summary>
        /// Authenticates the data using the specified handler.
        /// </summary>
        /// <param name="handler">The handler.</param>
        public override void Authenticate(IAuthenticationHandler handler)
        {
            // Double dispatch: the handler's overload for ManualUserPermission is chosen by this
            // object's runtime type.
            handler.Handle(this);
        }
    }
}
