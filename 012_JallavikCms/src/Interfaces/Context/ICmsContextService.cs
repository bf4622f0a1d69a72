/*
 * Exposes the site's paths, its build and version strings and its context flags through get-only
 * properties, plus string helpers for converting, decoding and tokenizing paths. Only those helper
 * methods take input.
 */
namespace Jallavik.Cms.Interfaces.Context
{
    /// <summary>
    /// Context Service
    /// </summary>
    public interface ICmsContextService
    {
        string SitePath { get; }
        string WorkareaPath { get; }
        string UIPath { get; }
        string UXPath { get; }
        string ServerControlTemplatePath { get;}
        string Build { get;}
        string Version { get;}
        bool IsContextValid { get; }
        bool IsPresentationServer { get; }
        bool IsToolbarEnabledForTemplate { get; }
        string VirtualPath(string path);
        string MapPath(string path);
        string UrlDecode(string url);
        bool IsDeviceHTML5 { get; }
        string TokenizePath(string path);        
    }
}
