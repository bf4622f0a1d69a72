// Stand-in for Enterprise Library Exception Handling (Microsoft.Practices.EnterpriseLibrary.ExceptionHandling):
// the members the project's code calls. A policy writes the exception to the trace log and says
// whether the caller should rethrow, as the "exceptionHandling" section of the configuration sets
// it for that policy (postHandlingAction None or NotifyRethrow; a policy the section does not name
// logs and does not ask for a rethrow).
using System;
using System.Configuration;
using System.Diagnostics;

namespace Microsoft.Practices.EnterpriseLibrary.ExceptionHandling
{
    public enum PostHandlingAction { None = 0, NotifyRethrow, ThrowNewException }

    public static class ExceptionPolicy
    {
        /// <summary>Handles the exception under the named policy; true asks the caller to rethrow.</summary>
        public static bool HandleException(Exception exceptionToHandle, string policyName)
        {
            if (exceptionToHandle == null) throw new ArgumentNullException("exceptionToHandle");
            Trace.TraceError("[{0}] {1}", policyName, exceptionToHandle);
            return GetPostHandlingAction(policyName) == PostHandlingAction.NotifyRethrow;
        }

        internal static PostHandlingAction GetPostHandlingAction(string policyName)
        {
            var section = ConfigurationManager.GetSection(ExceptionHandlingSettings.SectionName) as ExceptionHandlingSettings;
            if (section == null) return PostHandlingAction.None;
            foreach (ExceptionPolicyElement policy in section.ExceptionPolicies)
            {
                if (string.Equals(policy.Name, policyName, StringComparison.Ordinal)) return policy.PostHandlingAction;
            }
            return PostHandlingAction.None;
        }
    }

    /// <summary>The "exceptionHandling" section: the policies and what follows their handling.</summary>
    public class ExceptionHandlingSettings : ConfigurationSection
    {
        public const string SectionName = "exceptionHandling";

        [ConfigurationProperty("exceptionPolicies")]
        public ExceptionPolicyCollection ExceptionPolicies { get { return (ExceptionPolicyCollection)this["exceptionPolicies"]; } }
    }

    public class ExceptionPolicyCollection : ConfigurationElementCollection
    {
        protected override ConfigurationElement CreateNewElement() { return new ExceptionPolicyElement(); }
        protected override object GetElementKey(ConfigurationElement element) { return ((ExceptionPolicyElement)element).Name; }
    }

    public class ExceptionPolicyElement : ConfigurationElement
    {
        [ConfigurationProperty("name", IsRequired = true, IsKey = true)]
        public string Name { get { return (string)this["name"]; } }

        [ConfigurationProperty("postHandlingAction", DefaultValue = PostHandlingAction.None)]
        public PostHandlingAction PostHandlingAction { get { return (PostHandlingAction)this["postHandlingAction"]; } }
    }
}

namespace Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection
{
    /// <summary>Marks a class or member whose exceptions go through the named policy.</summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface | AttributeTargets.Method | AttributeTargets.Property, AllowMultiple = true)]
    public class ExceptionCallHandlerAttribute : Attribute
    {
        public ExceptionCallHandlerAttribute(string policyName) { PolicyName = policyName; }

        public string PolicyName { get; private set; }
    }
}
