namespace Jallavik.Cms.Framework.UI
{
    using System.Web.UI;

    /// <summary>
    /// This class is used to create a custom <see cref="Control"/>, so that it can be
    /// stored in the <see cref="System.Web.HttpCachePolicy"/>.
    /// </summary>
    /// <remarks>
    ///     When the <see cref="System.Web.HttpCachePolicy"/> adds a <see cref="Control"/>,
    ///     it tries to create its name, it will generate a type and namingcontainer that
    ///     is invalid, this object is designed to overcome these unwanted constraints.
    ///     Which are:
    ///     - GetType().Name == RegistrationHandler
    ///     - GetNamingContainer().UniqueID contains a backslash.
    /// </remarks>
    public class CacheControlProxy : Control
    {
        /// <summary>
        /// You can set the Control that you will use as the key you want to validate.
        /// </summary>
        public string TypeProxy { get; set; }

        /// <summary>
        /// You can set the UniqueID that you want to validate.
        /// </summary>
        public string NamingContainerProxy { get; set; }
    }
}
