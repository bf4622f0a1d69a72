using System;
using System.Collections.Generic;
using System.DirectoryServices;
using System.IO;
using Jallavik.WindowsServices.Common;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
using Microsoft.Practices.Unity.InterceptionExtension;

namespace Jallavik.FileSync.Common.DataConfiguration
{
    /// <summary>
    /// Summary description for ReadIISInfo
    /// </summary>
    [Tag("Logger")]
    [ExceptionCallHandler("Log Policy")]
    public class ReadIISInfo : IReadIISInfo
    {
        #region Data members

        /// <summary>
        /// Filled across all sites in the constructor. Duplicates are only checked within one site,
        /// so records from different sites may share an application name.
        /// </summary>
        private List<SiteInformation> _webDirs;
        /// <summary>
        /// Name that DoesExist compares against; it is set immediately before each Exists call in
        /// GetWebDirectories.
        /// </summary>
        private string _applicationName;

        #endregion

        #region Ctor/Dtor

        public ReadIISInfo()
        {
            // Any ADSI failure here propagates out of the constructor, so no instance is created
            // when the metabase cannot be read.
            List<DirectoryEntry> iisSites = GetIISSites();
            _webDirs = new List<SiteInformation>(1);

            foreach (DirectoryEntry entry in iisSites)
            {
                List<SiteInformation> webDirectories = GetWebDirectories(entry);
                _webDirs.AddRange(webDirectories);
            }
            iisSites = null;
        }

        #endregion

        #region Public Methods

        public List<SiteInformation> GetWebDirs()
        {
            return _webDirs;
        }

        #endregion

        #region Private Methods

        private List<DirectoryEntry> GetIISSites()
        {
            var iisSites = new List<DirectoryEntry>(1);
            try
            {
                // get all sites

                DirectoryEntry root = new DirectoryEntry("IIS://localhost/W3SVC");

                foreach (DirectoryEntry entry in root.Children)
                {
                    // Only web server entries are kept; other kinds of W3SVC children are skipped.
                    if (entry.SchemaClassName == "IIsWebServer")
                        iisSites.Add(entry);
                }
            }
            catch
            {
                throw;
            }

            return iisSites;
        }

        /// <summary>
        /// Returns the records for one site: the Root entry first if it qualifies, followed by its
        /// direct children, each tagged with the site's numeric ID, port and server comment. Deeper
        /// descendants are not visited, and any exception is rethrown unchanged.
        /// </summary>
        private List<SiteInformation> GetWebDirectories(DirectoryEntry objEntry)
        {
            DirectoryEntries childEntries = null;
            List<SiteInformation> iisSites = new List<SiteInformation>(2);
            try
            {
                Int32 siteID = 0;
                // NOTE: when testing code using Port 8010, depending on the types of binding, the Port part below will be ":8010:8010" and not broken down with just 8010, so this will break
                //      when testing for port 8010, use 8010 at the end.
                String httpPort = "80";
                string serverComment = "";
                if (objEntry != null)
                {
                    // Site entries under W3SVC are named by their numeric ID; a non-numeric name
                    // makes Convert.ToInt32 throw, and that exception is rethrown.
                    siteID = Convert.ToInt32(objEntry.Name);

                    if (objEntry.Properties["ServerBindings"].Value != null)
                    {
                        // Only the first binding is used. A binding such as ':80:' splits into
                        // three parts with the port at index 1, giving '80'; a binding with no
                        // colon leaves the default '80'.
                        string[] srvBindingAry = objEntry.Properties["ServerBindings"][0].ToString().Split(':');
                        if (srvBindingAry.Length > 1)
                        {
                            httpPort = srvBindingAry[1];
                        }
                    }

                    objEntry.Properties["ServerComment"].Value.ToString();
                    serverComment = objEntry.Properties["ServerComment"].Value.ToString();

                    // Swaps the site entry for its Root entry, built from the site ID, so the
                    // site's own properties are not read after this point.
                    objEntry = new DirectoryEntry("IIS://localhost/W3svc/" + siteID + "/Root");

                    if (objEntry != null)
                    {
                        childEntries = objEntry.Children;

                        if ((string.Compare(objEntry.SchemaClassName, "IIsWebServer") == 0 || (string.Compare(objEntry.SchemaClassName, "IIsWebDirectory") == 0 || string.Compare(objEntry.SchemaClassName, "IIsWebVirtualDir") == 0)))
                        {
                            SiteInformation site = new SiteInformation();

                            if (objEntry.Properties["Path"] != null)
                            {
                                site.SitePhysicalPath = objEntry.Properties["Path"].Value.ToString();
                            }

                            // For an AppRoot such as /LM/W3SVC/1/ROOT, GetFileName gives 'ROOT',
                            // so the name is taken from the parent segment instead, here '1', and
                            // ends up as '/1'. A named application whose AppRoot ends in
                            // /ROOT/Shop becomes '/Shop'.
                            site.ApplicationName = Path.GetFileName((string)objEntry.Properties["AppRoot"].Value);

                            if (site.ApplicationName.ToLower() == "root")
                            {
                                site.ApplicationName =
                                    Path.GetFileName(Path.GetDirectoryName((string) objEntry.Properties["AppRoot"].Value));
                            }
                            else
                            {
                                // Fallback physical path for a named application; it is replaced
                                // below whenever the Path property holds a value.
                                site.SitePhysicalPath = "/" + site.ApplicationName;
                            }

                            if (objEntry.Properties["Path"].Count > 0)
                                site.SitePhysicalPath = (string)objEntry.Properties["Path"][0];

                            site.ApplicationName = "/" + site.ApplicationName;

                            site.SiteName = siteID.ToString();
                            site.SiteId = siteID.ToString();
                            site.SitePort = httpPort;

                            // Records whose final name is '/root' are left out. The rest are added
                            // only if no earlier record in this site has the same application
                            // name, compared case-sensitively.
                            if (site.ApplicationName.ToLower() != "/root")
                            {
                                _applicationName = site.ApplicationName;
                                // look to see if the site already exists in the collection
                                if (iisSites.Exists(DoesExist) == false)
                                {
                                    iisSites.Add(site);
                                }
                            }
                            // The record is already in the list by reference, so setting the
                            // comment after Add still reaches the stored record.
                            site.ServerComment = serverComment;
                        }
                    }

                    // Children of Root are handled the same way, except that a child with no Path
                    // of its own falls back to the Root entry's Path.
                    foreach (DirectoryEntry childEntry in childEntries)
                    {
                        if (childEntry != null)
                        {
                            if ((string.Compare(childEntry.SchemaClassName, "IIsWebServer") == 0 || (string.Compare(childEntry.SchemaClassName, "IIsWebDirectory") == 0 || string.Compare(childEntry.SchemaClassName, "IIsWebVirtualDir") == 0)))
                            {
                                SiteInformation site = new SiteInformation();

                                if (childEntry.Properties["Path"] != null &&
                                    childEntry.Properties["Path"].Value != null)
                                {
                                    site.SitePhysicalPath = childEntry.Properties["Path"].Value.ToString();
                                }
                                else if (objEntry.Properties["Path"] != null)
                                {
                                    site.SitePhysicalPath = objEntry.Properties["Path"].Value.ToString();
                                }

                                site.ApplicationName = Path.GetFileName((string) childEntry.Properties["AppRoot"].Value);

                                if (site.ApplicationName.ToLower() == "root")
                                {
                                    site.ApplicationName =
                                        Path.GetFileName(Path.GetDirectoryName((string)childEntry.Properties["AppRoot"].Value));
                                }
                                else
                                {
                                    site.SitePhysicalPath = "/" + site.ApplicationName;
                                }

                                if (childEntry.Properties["Path"] != null &&
                                    childEntry.Properties["Path"].Value != null)
                                {
                                    site.SitePhysicalPath = childEntry.Properties["Path"].Value.ToString();
                                }

                                site.ApplicationName = "/" + site.ApplicationName;
                                site.SiteName = siteID.ToString();
                                site.SitePort = httpPort;

                                site.SiteId = siteID.ToString();

                                if (site.ApplicationName.ToLower() != "/root")
                                {
                                    _applicationName = site.ApplicationName;
                                    if (iisSites.Exists(DoesExist) == false)
                                    {
                                        // Child records get the site's comment with their
                                        // application name appended, so comment 'Main' and '/Shop'
                                        // give 'Main/Shop'.
                                        site.ServerComment = serverComment + site.ApplicationName;
                                        iisSites.Add(site);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch
            {
                throw;
            }
            return iisSites;
        }

        /// <summary>
        /// Predicate for List.Exists: true when a record's ApplicationName equals _applicationName
        /// exactly, so '/Shop' and '/shop' count as different.
        /// </summary>
        private bool DoesExist(SiteInformation siteInfo)
        {
            if (siteInfo.ApplicationName == _applicationName)
            {
                return true;
            }
            return false;
        }

        #endregion
    }
}
