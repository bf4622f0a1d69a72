/*
 * Stores and reads device preview records through a repository and converts their image paths
 * between site paths and the "~/" token. Add tokenizes the paths before the repository stores the
 * record and resolves them again afterward. Every read resolves the records it returns, so callers
 * see site paths while storage keeps the token. The repository and the path converter are each
 * created once per manager, on first use, from the request information.
 */
namespace Jallavik.Cms.Mobile {
    using System;
    using System.Collections.Generic;

    using Jallavik.Cms.Common;

    /// <summary>
    /// The device preview records themselves: the SQL repository stores them, and their image
    /// paths are stored with the site path as the token "~/" and handed out as site paths.
    /// </summary>
    public partial class DevicePreviewManager {
        private IDevicePreviewRepository devices;
        private SitePathTokens context;

        public DevicePreviewManager() {
        }

        public DevicePreviewManager(EkRequestInformation requestInformation) : base(requestInformation) {
        }

        private IDevicePreviewRepository Devices {
            // Built on first use, so the request information must be set by the time any
            // repository call is made.
            get { return this.devices ?? (this.devices = new CmsDevicePreviewSqlRepository(this.RequestInformation)); }
        }

        private SitePathTokens Context {
            get { return this.context ?? (this.context = new SitePathTokens(this.RequestInformation.SitePath)); }
        }

        public DevicePreviewData Add(DevicePreviewData preview) {
            if (preview == null) {
                throw new ArgumentNullException("preview");
            }

            // The order matters: tokenize, store, then resolve, so the object handed back to the
            // caller carries site paths again rather than tokens.
            TokenizePaths(preview);
            Devices.AddDevicePreview(preview);
            ResolveContextTokens(preview);

            return preview;
        }

        public void Delete(long id) {
            Devices.DeleteDevicePreview(id);
        }

        public List<DevicePreviewData> GetAll() {
            return Resolved(Devices.GetDevicePreviews());
        }

        public DevicePreviewData GetItem(long id) {
            var preview = Devices.GetDevicePreview(id);
            // A missing record comes back as null and is not resolved.
            if (preview != null) {
                ResolveContextTokens(preview);
            }

            return preview;
        }

        public List<DevicePreviewData> GetList(Criteria<DevicePreviewProperty> criteria) {
            return Resolved(Devices.GetDevicePreviews(criteria));
        }

        public List<DevicePreviewData> GetList(long breakpointId) {
            var criteria = new Criteria<DevicePreviewProperty>();
            criteria.AddFilter(DevicePreviewProperty.BreakpointId, CriteriaFilterOperator.EqualTo, breakpointId);

            return GetList(criteria);
        }

        public List<DevicePreviewData> GetList(long breakpointId, long templateId) {
            var criteria = new Criteria<DevicePreviewProperty>();
            criteria.AddFilter(DevicePreviewProperty.BreakpointId, CriteriaFilterOperator.EqualTo, breakpointId);
            // Both filters are added to the same criteria, alongside each other.
            criteria.AddFilter(DevicePreviewProperty.TemplateId, CriteriaFilterOperator.EqualTo, templateId);

            return GetList(criteria);
        }

        private List<DevicePreviewData> Resolved(List<DevicePreviewData> previews) {
            // Resolves the records in place and returns the same list rather than a copy.
            previews.ForEach(ResolveContextTokens);

            return previews;
        }

        /// <summary>
        /// A path under the site path is tokenized as "~/" and the rest of the path; resolving puts
        /// the site path back. Other paths stay as they are.
        /// </summary>
        private class SitePathTokens {
            private const string Token = "~/";
            private readonly string sitePath;

            public SitePathTokens(string sitePath) {
                // Normalizes to exactly one trailing slash: "/site" and "/site//" both become
                // "/site/", and a null or empty site path becomes "/".
                this.sitePath = string.IsNullOrEmpty(sitePath) ? "/" : sitePath.TrimEnd('/') + "/";
            }

            public string VirtualPath(string path) {
                // The token check is case-sensitive. With site path "/site/", "~/img/a.png"
                // becomes "/site/img/a.png", while null and paths without the token pass through
                // unchanged.
                return path != null && path.StartsWith(Token, StringComparison.Ordinal) ? this.sitePath + path.Substring(Token.Length) : path;
            }

            public string TokenizePath(string path) {
                // The prefix match ignores case, so "/SITE/img/a.png" becomes "~/img/a.png". A
                // path of "/site" without the slash does not match. With site path "/", every path
                // starting with "/" is tokenized.
                return path != null && path.StartsWith(this.sitePath, StringComparison.OrdinalIgnoreCase) ? Token + path.Substring(this.sitePath.Length) : path;
            }
        }
    }
}
