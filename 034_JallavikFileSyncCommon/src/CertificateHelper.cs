/*
 * Produces the X509 certificate for a configured certificate path, drawing on one of two sources
 * chosen by the integrated-security setting. With integrated security on, the path's file name
 * serves as a subject name to search the local machine's personal certificate store. Otherwise the
 * string is read as 'file|password', the file is resolved to a server path with a 'certificate'
 * subfolder tried when it is missing, and the certificate is loaded from disk with that password.
 * Empty input or an unfound certificate gives null, while a string with more than one '|' throws.
 */
using System;
using System.Security.Cryptography.X509Certificates;
using System.IO;
using Jallavik.FileSync.Common.Sync;
using Jallavik.WindowsServices.Common;

namespace Jallavik.FileSync.Common
{
    internal static class CertificateHelper
    {
        public static X509Certificate2 LoadFromFile(string file)
        {
            X509Certificate2 certificate;
            X509Store store;
            if (FileSyncUtils.IsIntegratedSecurityEnabled())
            {
                DebugWriter.WriteLine("security", "Integrated security is configured.");
                certificate = null;
                try
                {
                    // The store is opened only if it already exists, and the search uses just the
                    // file name: 'C:\certs\site.pfx' looks for 'site.pfx'. FindBySubjectName
                    // matches subject names containing that text, validOnly false keeps expired or
                    // untrusted certificates, and the first match is taken; with no match the [0]
                    // index throws, the catch logs it and null is returned.
                    store = new X509Store(StoreName.My, StoreLocation.LocalMachine);
                    store.Open(OpenFlags.OpenExistingOnly);
                    DebugWriter.WriteLine("security", "Opened certificate store.");

                    // FIND THE SPECIFIC CERT BASED ON ITS FILENAME
                    certificate = store.Certificates.Find(X509FindType.FindBySubjectName, Path.GetFileName(file), false)[0];
                    DebugWriter.WriteLine("security", "Completed certificate search.");
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);
                }
                return certificate;
            }
            else
            {
                DebugWriter.WriteLine("security", "Integrated security is NOT configured.");

                if (file != null) { file = file.Trim(); }
                if (string.IsNullOrEmpty(file))
                {
                    return null;
                }

                // For example 'C:\certs\site.pfx|secret' yields a path and password, a string with
                // no '|' loads with an empty password, and 'a|b|c' has three parts and is
                // rejected. Only the path part is trimmed, not the password.
                string[] filePassword = file.Split('|');
                if (filePassword.Length > 2)
                {
                    throw new ArgumentException("Certificate file name format is not valid. It is in the format 'file|password'");
                }

                string fileName = PathHelper.LocateServerPath(filePassword[0].Trim());
                string password = string.Empty;

                if (filePassword.Length == 2)
                {
                    password = filePassword[1];
                }

                // When the file is missing, any 'localhost' in the path is replaced by this
                // machine's host name, then the same file name is tried in a 'certificate'
                // subfolder, so 'C:\certs\site.pfx' becomes 'C:\certs\certificate\site.pfx'. If
                // that does not exist either, null is returned.
                if (!File.Exists(fileName))
                {
                    if (fileName.IndexOf("localhost") > -1)
                    {
                        fileName = fileName.Replace("localhost", ServiceConfiguration.GetHostName());
                    }
                    if (fileName.ToLower().IndexOf(ServiceConfiguration.GetHostName().ToLower()) > -1)
                    {
                        fileName = fileName.Replace(ServiceConfiguration.GetHostName(), ServiceConfiguration.GetHostName());
                    }

                    string dirName = Path.GetDirectoryName(fileName);
                    string cfileName = dirName + "\\certificate\\" + Path.GetFileName(fileName);
                    if (File.Exists(cfileName))
                    {
                        fileName = cfileName;
                    }
                    else
                    {
                        DebugWriter.WriteLine("security", string.Format("The certificate file does NOT exist at: {0}", fileName));
                        return null;
                    }
                }
                else
                {
                    DebugWriter.WriteLine("security", string.Format("The certificate file exists at: {0}", fileName));
                }


                return new X509Certificate2(fileName, password);
            }
        }
    }
}
