using System;
using System.Security.Permissions;
namespace Jallavik.ASM.BrameRia
{
    /// <summary>
    /// An argument was unexpectedly null that represents an adaptive image process that should not be null.
    /// </summary>
    [Serializable]
    class MissingAdaptiveImageProcessConfigException : ArgumentNullException
    {
        /// <summary>
        /// A parameterless constructor.
        /// </summary>
        public MissingAdaptiveImageProcessConfigException() { }

        /// <summary>
        /// Creates a new <see cref="MissingAdaptiveImageProcessConfigException"/>.
        /// </summary>
        public MissingAdaptiveImageProcessConfigException(string paramName) : base(paramName) { }
    } 
}
