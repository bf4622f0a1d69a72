/*
 * Splits a raw database version string into four numeric parts and stores them, together with the
 * site version, in a VersionDetail. VersionParser sets ParseSuccess and the numeric parts, and any
 * failed parse leaves every numeric part null.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// No member carries DataMember, so the data contract serializer writes none of these
    /// properties.
    /// </summary>
    [Serializable]
    [DataContract]
    public class VersionDetail
    {
        public VersionDetail(string rawDBVersion, CmsVersion siteVersion)
        {
            RawDBVersion = rawDBVersion;
            SiteVersion = siteVersion;
        }

        public bool? ParseSuccess { get; set; }
        public int? MajorVersion { get; set; }
        public int? MinorVersion1 { get; set; }
        public int? MinorVersion2 { get; set; }
        public int? Build { get; set; }
        public string RawDBVersion { get; set; }
        public CmsVersion SiteVersion { get; set; }

        /// <summary>
        /// Reports only the raw string and the site version, not the parsed parts.
        /// </summary>
        public override string ToString()
        {
            return string.Format("[RawDBVersion={0}, SiteVersion={1}]", RawDBVersion, SiteVersion);
        }
    }

    public static class VersionParser
    {
        public static VersionDetail ParseVersionString(string rawDBVersion, CmsVersion siteVersion)
        {
            VersionDetail vd = new VersionDetail(rawDBVersion, siteVersion);
            vd.ParseSuccess = false;
            // rawDBVersion must not be null. Split returns at least one element, so the checks
            // reduce to needing four parts; any parts after the fourth are ignored.
            string[] versionComponents = rawDBVersion.ToLower().Split(new char[] { '.' });
            if(versionComponents == null || versionComponents.Length == 0 || versionComponents.Length < 4)
            {
                return vd;
            }

            int major = 0;
            int minor1 = 0;
            int minor2 = 0;
            int build = 0;

            if(!int.TryParse(versionComponents[0], out major))
            {
                return vd;
            }

            if(!int.TryParse(versionComponents[1], out minor1))
            {
                return vd;
            }

            if(!int.TryParse(versionComponents[2], out minor2))
            {
                return vd;
            }

            if(!int.TryParse(versionComponents[3], out build))
            {
                return vd;
            }

            // The parts are assigned only once all four parse: "10.5.2.1234" gives 10, 5, 2 and
            // 1234, while "10.5.x.1" leaves all four null.
            vd.MajorVersion = major;
            vd.MinorVersion1 = minor1;
            vd.MinorVersion2 = minor2;
            vd.Build = build;
            vd.ParseSuccess = true;

            return vd;
        }
    }
}
