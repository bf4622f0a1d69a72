using System;
using System.IO;
using System.Collections.Generic;

using Microsoft.Win32;

namespace Jallavik.Cloud
{
    /// <summary>
    /// Content-type lookup by file extension: the registry first, then the
    /// GlobalVariable.ContentType list.
    /// </summary>
    public static class MimeType
    {
        private static readonly Dictionary<string, string> _mimeType;
        static MimeType()
        {
            _mimeType = new Dictionary<string, string>();
            string[] keyvalue;
            foreach (string s in GlobalVariable.ContentType)
            {
                // Each entry is "type|extension". An entry without '|' or a duplicate type throws
                // here, and then every MimeType call fails with TypeInitializationException.
                keyvalue = s.Split('|');
                _mimeType.Add(keyvalue[0].Trim(), keyvalue[1].Trim());
            }
        }
        public static string GetMIMETypeRegistry(string filepath)
        {
            var file = new FileInfo(filepath);
            string extension = file.Extension.ToLower();
            // html and js are answered before the registry, so the machine's registry cannot
            // change them.
            switch (extension)
            {
                case ".htm":
                case ".html":
                    return "text/html";
                case ".js":
                    return "text/javascript";
            }
            // Both sides of the comparison are lowercased and include the leading dot. If this key
            // is missing, fileTypes is null and the loop throws.
            var fileTypes = Registry.ClassesRoot.OpenSubKey("MIME\\Database\\Content Type");
            foreach (string fileType in fileTypes.GetSubKeyNames())
            {

                RegistryKey fileDescription = fileTypes.OpenSubKey(fileType);
                if (fileDescription != null)
                {
                    var subkeyValue = fileDescription.GetValue("Extension");
                    if (subkeyValue != null)
                    {
                        if (subkeyValue.ToString().ToLower() == extension)
                        {
                            return fileType;
                        }
                    }
                }
            }

            //read subkeys
            RegistryKey fileKeys = Registry.ClassesRoot.OpenSubKey(extension);
            // Fallback: the Content Type value under the extension's own key.
            if (fileKeys != null)
            {
                var fileType = fileKeys.GetValue("Content Type");
                if (fileType != null)
                {
                    return fileType.ToString().ToLower();
                }
            }
            // Null when neither registry source knows the extension.
            return null;
        }

        /// <summary>
        /// This method finds the content type of the object from the static list of content types.
        /// The dictionary is built from a list of key value pairs where the Content Type of the object is the Key <br/>
        /// and the extension of the cms object is the value <br/>
        /// eg:<br/>
        /// {"image/png",.png} <br/>
        /// <br/>
        /// </summary>
        /// <param name="path">The file name or the file path whose content type must be fetched</param>
        /// <returns>the content type</returns>
        public static string GetMIMETypeStatic(string path)
        {
            var file = new FileInfo(path);
            string extension = file.Extension.ToLower();
            // The first type whose extension matches wins; null when none does.
            foreach (string key in _mimeType.Keys)
            {
                var value = _mimeType[key];
                if (value.ToString().ToLower() == extension)
                {
                    return key;
                }
            }
            return null;
        }

        /// <summary>
        /// Note: Registry Read requires the You must enable Full Trust for the partial trust to work for the site.
        /// </summary>
        /// <param name="path">The path to the file whose mime type is required.</param>
        /// <returns>The Mime Type of the file.</returns>
        // Summary:
        //      For Repository (aws.mvc site), ignore the hashcode (last 36 letters) of the replacement file name.
        public static string GetMIMEType(string path)
        {
            // Assumes such paths are at least 36 characters long; a shorter one throws.
            if (path.StartsWith("dmdata/"))
            { 
                // cut off the last 36 letters which hold the hashcode of the replacement file.
                path = path.Substring(0, path.Length - 36);
            }
            string mimeType = "";
            // Registry failures of any kind are swallowed so the static list can still answer; the
            // result can still be null.
            try
            {
                mimeType = GetMIMETypeRegistry(path);    
            } 
            catch 
            {
                // ignore the registry read as the not-administartor does not have the rights.
            }
            
            
            // if failed, use the static content type list
            if (string.IsNullOrEmpty(mimeType))
            {
                mimeType = GetMIMETypeStatic(path);
            }
            
            return mimeType;
        }
        public static string LookupMimeType(string extension)
        {
            extension = extension.ToLower();
            var fileTypes = Registry.ClassesRoot.OpenSubKey("MIME\\Database\\Content Type");
            try
            {
                foreach (string fileType in fileTypes.GetSubKeyNames())
                {

                    RegistryKey fileDescription = fileTypes.OpenSubKey(fileType);
                    // Equals compares against the raw registry object, so the extension must
                    // include the dot and the stored value must be lowercase to match.
                    if (extension.Equals(fileDescription.GetValue("Extension")))
                        return fileType;
                }
            }
            finally
            {
                fileTypes.Close();
            }

            // Returns an empty string, not null, when nothing matches.
            return "";
        }
    }
}
