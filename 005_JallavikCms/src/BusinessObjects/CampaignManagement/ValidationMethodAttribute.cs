using System;

namespace Jallavik.Cms.Common
{
    /// <summary>
    /// Marks a public business-object method whose arguments are data objects that the method
    /// validates itself (CTAEmbedManager.GetEmbedCode, ExactTarget.Authenticate).
    /// </summary>
    [AttributeUsage(AttributeTargets.Method, Inherited = true, AllowMultiple = false)]
    public sealed class ValidationMethodAttribute : Attribute
    {
    }
}
