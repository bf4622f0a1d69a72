/*
 * Holds the application path, site path and user id as plain strings.
 */
using System.Web;

namespace Jallavik.Profile
{
    public class HostData
    {
        public string ApplicationPath { get; set; }
        public string SitePath { get; set; }
        public string UserId { get; set; }
    }
}
