namespace Jallavik.Cms.Analytics.Providers
{
    using Jallavik.Cms.Analytics.Reporting;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// Defines an installer for an analytics provider.
    /// </summary>
    public interface IInstaller
    {
    }
}
