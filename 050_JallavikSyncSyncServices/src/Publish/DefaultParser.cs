namespace Jallavik.Sync.SyncServices.Publish
{
    using System;
    using System.Text;
    using System.Runtime.InteropServices;
    using ManageContent;
    
    /// <summary>
    /// Default text extractor process. Uses IFilter
    /// </summary>
    public class DefaultParser
    {
        /// <summary>
        /// Call LoadIFilter from query.dll, which automatically determines the
        /// correct IFilter to use for a given file.
        /// </summary>
        /// <param name="pwcsPath">The path of the file to be parsed.</param>
        /// <param name="pUnkOuter">The controlling IUnknown (always null).</param>
        /// <param name="ppIUnk">The address of the IUnknown ptr that will receive the
        /// new IFilter.</param>
        /// <returns>IFilter instance or null</returns>
        [DllImport("query.dll", CharSet = CharSet.Unicode)]
        private static extern int LoadIFilter(string pwcsPath, [MarshalAs(UnmanagedType.IUnknown)] object pUnkOuter, ref IFilter ppIUnk);

        /// <summary>
        /// Wraps query.dlls LoadIFilter function to determine and loads the appropriate IFilter
        /// </summary>
        /// <param name="filename">The path to the file</param>
        /// <returns>An IFilter for extracting text from the provided file name</returns>
        private static IFilter loadIFilter(string filename)
        {
            Object nullObject = null;
            IFilter ppIFilter = null;
            int hr = LoadIFilter(filename, nullObject, ref ppIFilter);

            if (hr != 0)
            {
                // no IFilter for file
                return null;
            }
            else
            {
                return ppIFilter;
            }            
        }
        
        /// <summary>
        /// Checks whether file is of a type that can be parsed.
        /// </summary>
        /// <param name="filename">The path to the file to be parsed</param>
        /// <returns>True if we have a filter for the file, false if not.</returns>
        public static bool IsParseable(string filename)
        {       
            return loadIFilter(filename) != null;
        }

        /// <summary>
        /// Gets the text for a IFilter supported document
        /// </summary>
        /// <param name="path">Path to the file</param>
        /// <returns>Extracted text or empty string on error</returns>
        public static string Extract(string path)
        {
            StringBuilder sb = new StringBuilder();            
            IFilter filter = null;
            
            try
            {
                filter = loadIFilter(path);

                if (filter == null)
                {
                    return string.Empty;
                }
                
                uint dwflags = 0;
                STAT_CHUNK sc = default(STAT_CHUNK);
                IFILTER_INIT flags = IFILTER_INIT.CANON_PARAGRAPHS
                                   | IFILTER_INIT.HARD_LINE_BREAKS
                                   | IFILTER_INIT.CANON_HYPHENS
                                   | IFILTER_INIT.CANON_SPACES
                                   | IFILTER_INIT.APPLY_INDEX_ATTRIBUTES
                                   | IFILTER_INIT.APPLY_CRAWL_ATTRIBUTES
                                   | IFILTER_INIT.APPLY_OTHER_ATTRIBUTES
                                   | IFILTER_INIT.SEARCH_LINKS
                                   | IFILTER_INIT.FILTER_OWNED_VALUE_OK;
                int hr = filter.Init(flags, 0, null, ref dwflags);

                if (hr != 0)
                {
                    string message = string.Format("Problem initializing an IFilter for:\n{0} \n\n", path);
                    throw new Exception(message);
                }

                while ((hr = filter.GetChunk(out sc)) == 0)
                {
                    if (sc.flags == CHUNKSTATE.CHUNK_TEXT)
                    {
                        IFilterReturnCodes scode = IFilterReturnCodes.S_OK;
                        while (scode == IFilterReturnCodes.S_OK || scode == IFilterReturnCodes.FILTER_S_LAST_TEXT)
                        {
                            const uint CHUNK_SIZE = 64 * 1024;
                            StringBuilder sb2 = new StringBuilder((int)CHUNK_SIZE);
                            uint textSize = CHUNK_SIZE;

                            scode = (IFilterReturnCodes)filter.GetText(ref textSize, sb2);
                            if (textSize > 0 && sb2.Length > 0)
                            {
                                if (sb2.Length < textSize)
                                {
                                    textSize = (uint)sb2.Length;
                                }

                                sb.Append(sb2.ToString(0, (int)textSize));
                                sb.Append(" ");
                            }
                        }
                    }
                }
            }
            finally
            {
                if (filter != null)
                {
                    ComUtils.ReleaseObject(filter);
                }
            }

            return sb.ToString();
        }
    }
}
