/*
 * Reads and writes XLIFF 1.1 skeleton documents that carry a localizable CMS object between export
 * and import. DeserializeHeader parses a skeleton string, keeps XPath navigators over its file,
 * header and body, and recovers the object type and the source and target language IDs from either
 * a tool block or an older prop-group block. Serialize asks the source object for its body text,
 * then wraps it in a fixed preamble, per-object header elements and fixed closing tags. The XPath
 * helpers resolve the xlf and tellara prefixes only through the namespace manager that
 * DeserializeHeader creates on the same instance.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.XPath;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    /// <summary>
    /// An instance caches the generated preamble, the header-to-body block and the closing block
    /// after first use, so later Serialize calls on the same instance reuse the first call's
    /// timestamp and user name.
    /// </summary>
    public class XliffSkeleton
    {
        #region .ctor

        /// <summary>
        /// The request information supplies the logged-in user name for the phase element and is
        /// passed to LocaleManager when note languages are resolved; the two paths are stored for
        /// code that receives this instance during serialization.
        /// </summary>
        public XliffSkeleton(EkRequestInformation requestInfo, string folderPath, string auxFilesPath)
        {
            this.requestInfo = requestInfo;
            FolderPath = folderPath;
            AuxFilesPath = auxFilesPath;
        }

        /// <summary>
        /// Private, so code outside the class must supply request information and paths through the
        /// other constructor.
        /// </summary>
        private XliffSkeleton()
        {
        }

        #endregion

        #region Fields

        private EkRequestInformation requestInfo;
        private XPathDocument xliffDoc;
        /// <summary>
        /// After DeserializeHeader this points at the first xlf:file element, or is null if the
        /// document has none.
        /// </summary>
        private XPathNavigator xliffFile;
        private XPathNavigator xliffHeader;
        /// <summary>
        /// Maps xlf to the XLIFF 1.1 namespace and tellara to the product namespace; every helper
        /// below passes it, so prefixed paths resolve only after DeserializeHeader has created it.
        /// </summary>
        private XmlNamespaceManager ns;

        /// <summary>
        /// These three builders are filled once on first use and then returned as they are on every
        /// later call; Serialize only appends their contents, so they are not modified after
        /// creation.
        /// </summary>
        private StringBuilder beginXliffHeader;
        private StringBuilder endHeaderBeginBody;
        private StringBuilder endBodyXliff;

        #endregion

        #region Deserialize

        /// <summary>
        /// The type falls back to Content and both language IDs to 0 whenever a value is missing or
        /// unreadable. A tool element with tool-id Jallavik takes precedence, and the older
        /// prop-group format is read only when no such tool element exists.
        /// </summary>
        public void DeserializeHeader(string strXliffSkeletonData)
        {
            try
            {
                // Reset first, so a reused instance does not keep values from an earlier skeleton
                // when the new one lacks them.
                TranslatableType = LocalizableCmsObjectType.Content;
                OriginalFile = string.Empty;
                SourceLanguageID = 0;
                TargetLanguageID = 0;

                // DTD content is ignored and no resolver is set, so DTDs or external entities
                // referenced by the input are not fetched while parsing.
                using (XmlReader reader = XmlReader.Create(new StringReader(strXliffSkeletonData), new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore, XmlResolver = null }))
                {
                    xliffDoc = new XPathDocument(reader);
                }
                xliffFile = xliffDoc.CreateNavigator();

                // The prefixes are registered on the document's own name table before any prefixed
                // XPath below is evaluated.
                ns = new XmlNamespaceManager(xliffFile.NameTable);
                ns.AddNamespace("xlf", "urn:oasis:names:tc:xliff:document:1.1");
                ns.AddNamespace("tellara", "urn:jallavik:xliff");

                xliffFile.MoveToRoot();
                // Only the first file element is used. If there is none, xliffFile becomes null,
                // the original lookup falls back to empty, and the header lookup then throws,
                // which ends in the catch below.
                xliffFile = xliffFile.SelectSingleNode(string.Format("{0}:{1}/{0}:{2}[1]", "xlf", "xliff", "file"), ns);
                OriginalFile = GetValueAsString(xliffFile, "@original", string.Empty);

                // A missing header is allowed; the type, the language IDs, the tool and the
                // prop-group then keep their reset values.
                xliffHeader = xliffFile.SelectSingleNode(string.Format("{0}:{1}", "xlf", "header"), ns);

                // Reset these to nothing
                XliffTool = null;
                XliffPropGroup = null;

                // Check for header XML element
                if (xliffHeader != null)
                {
                    // Matches only a tool whose tool-id is exactly "Jallavik", which is the
                    // element SerializeJallavikProperties writes.
                    XliffTool = xliffHeader.SelectSingleNode(string.Format("{0}:{1}[@{2}='{3}']", "xlf", "tool", "tool-id", "Jallavik"), ns);

                    // TRIDION Profile
                    if (XliffTool != null)
                    {
                        string strUntrusted;

                        // The default is the text "Content", so a missing value parses back to
                        // Content. Because matching ignores case, a value such as "content" also
                        // parses.
                        strUntrusted = GetValueAsString(XliffTool, string.Format("tellara:value[@name='{0}']", "CmsTranslatableType"), LocalizableCmsObjectType.Content.ToString());
                        this.TranslatableType = LocalizableCmsObjectType.Content;
                        try
                        {
                            // Text that names no enum member makes Enum.Parse throw, and the type
                            // then stays Content.
                            this.TranslatableType = (LocalizableCmsObjectType)Enum.Parse(typeof(LocalizableCmsObjectType), strUntrusted, true);
                        }
                        catch
                        {
                            //continue on, using Content (from above)
                        }

                        // GetValueAsInt returns 0 when the value is absent or is not an integer;
                        // for example, the text "abc" yields 0.
                        this.SourceLanguageID = GetValueAsInt(XliffTool, string.Format("tellara:value[@name='{0}']", "SourceLanguageId"), 0);
                        this.TargetLanguageID = GetValueAsInt(XliffTool, string.Format("tellara:value[@name='{0}']", "TargetLanguageId"), 0);
                    }
                    else
                    {
                        // Version 1.x properties
                        XliffPropGroup = xliffHeader.SelectSingleNode(string.Format("{0}:{1}[@name='{2}']", "xlf", "prop-group", "Jallavik"), ns);
                        // Reached only when no tool element matched. The same fallbacks apply, but
                        // the values are read from prop elements keyed by prop-type.
                        if (XliffPropGroup != null)
                        {
                            string strUntrusted;

                            strUntrusted = GetValueAsString(XliffPropGroup, string.Format("{0}:{1}[@prop-type='{2}']", "xlf", "prop", "CmsTranslatableType"), LocalizableCmsObjectType.Content.ToString());
                            this.TranslatableType = LocalizableCmsObjectType.Content;
                            try
                            {
                                this.TranslatableType = (LocalizableCmsObjectType)Enum.Parse(typeof(LocalizableCmsObjectType), strUntrusted, true);
                            }
                            catch
                            {
                                //continue on, using Content (from above)
                            }
                            this.SourceLanguageID = GetValueAsInt(XliffPropGroup, string.Format("{0}:{1}[@prop-type='{2}']", "xlf", "prop", "SourceLanguageId"), 0);
                            this.TargetLanguageID = GetValueAsInt(XliffPropGroup, string.Format("{0}:{1}[@prop-type='{2}']", "xlf", "prop", "TargetLanguageId"), 0);
                        }
                    }
                }

                // Get body from xliff input
                XliffBody = xliffFile.SelectSingleNode(string.Format("{0}:{1}", "xlf", "body"), ns);
            }
            catch (Exception ex)
            {
                // Any parse or XPath failure, such as malformed XML, goes to
                // EkException.ThrowException; the properties may then hold reset values or partial
                // results.
                EkException.ThrowException(ex);
            }
        }

        public LocalizableCmsObjectType TranslatableType
        {
            get;
            private set;
        }

        public string OriginalFile
        {
            get;
            private set;
        }

        public int SourceLanguageID
        {
            get;
            private set;
        }

        public int TargetLanguageID
        {
            get;
            private set;
        }

        /// <summary>
        /// Navigator on the xlf:body element, or null if there is none; it stays over the parsed
        /// document so that callers can walk the body content.
        /// </summary>
        internal XPathNavigator XliffBody
        {
            get;
            private set;
        }

        /// <summary>
        /// Set only when the header holds the Jallavik tool element, while XliffPropGroup is set
        /// only when it does not, so after DeserializeHeader at most one of the two is non-null.
        /// </summary>
        internal XPathNavigator XliffTool
        {
            get;
            private set;
        }

        internal XPathNavigator XliffPropGroup
        {
            get;
            private set;
        }

        internal string FolderPath
        {
            get;
            private set;
        }

        /// <summary>
        /// Unlike FolderPath, this path can be changed by other code in the assembly after
        /// construction.
        /// </summary>
        internal string AuxFilesPath
        {
            get;
            set;
        }

        #endregion

        #region Serialize

        /// <summary>
        /// Serializes the source object into an XLIFF skeleton.
        /// </summary>
        /// <param name="sourceObject">The source object data to be exported in the skeleton.</param>
        /// <param name="timestamp">The timestamp of the original request (for consistency).</param>
        /// <returns>String containing the serialized XLIFF.</returns>
        public string Serialize(ILocalizable sourceObject, DateTime timestamp)
        {
            StringBuilder sb = new StringBuilder();

            // SourceLanguageID is set before the source object serializes its body, so code it
            // calls with this instance sees the object's language.
            try
            {
                // Populate SourceLanguageID with the source object's LanguageID (in case we have a different default Language property)
                this.SourceLanguageID = sourceObject.LanguageId;

                // serialize items
                string strXliffSQL = sourceObject.SerializeXliffSkeleton(this);
                // A null or empty body from the source object produces an empty string: no
                // preamble, header or closing tags are written at all.
                if (!string.IsNullOrEmpty(strXliffSQL))
                {
                    // serialize header start blocks
                    sb.Append(this.SerializeBegin(strXliffSQL, string.Empty, requestInfo.LoggedInUsername, string.Empty, timestamp));

                    // The order keeps the output well formed. The preamble leaves the header open,
                    // header elements go inside it, the middle block closes the header and opens
                    // the body, the object's text follows, and the end block closes the body, the
                    // file and the root.
                    sb.Append(this.SerializeHeaderElements(sourceObject));

                    sb.Append(SerializeMiddle());

                    // Append sql
                    sb.Append(strXliffSQL);

                    sb.Append(SerializeEnd());
                }
            }
            catch (Exception ex)
            {
                // Failures raised by the source object or by any block builder are passed to
                // EkException.ThrowException.
                EkException.ThrowException(ex);
            }

            return sb.ToString();
        }

        public static string ReplaceTargetLanguage(string strXliff, string strPrevTargetLanguage, string strTargetLanguage)
        {
            // Replaces every exact occurrence of the attribute text. For example, previous "en"
            // and new "fr" turn target-language="en" into target-language="fr"; since
            // SerializeBegin always writes target-language="en", "en" is the previous value for a
            // freshly built skeleton.
            return strXliff.Replace("target-language=\"" + strPrevTargetLanguage + "\"", "target-language=\"" + strTargetLanguage + "\"");
        }

        /// <summary>
        /// Replaces the TargetLanguageID element value from the data within a serialized XLIFF skeleton.
        /// </summary>
        /// <param name="strXliff">The serialized XLIFF skeleton to be manipulated.</param>
        /// <param name="prevTargetLanguageID">The previous locale ID.</param>
        /// <param name="targetLanguageID">The new locale ID to replace the old.</param>
        /// <returns>The entire new XLIFF skeleton containing the replaced ID value.</returns>
        public static string ReplaceTargetLanguageID(string strXliff, int prevTargetLanguageID, int targetLanguageID)
        {
            // test for which kind of file this is - proprietary or profile
            if (strXliff.Contains("<tellara:value"))
            {
                // then it is the profile, in TRIDION format
                return strXliff.Replace("name=\"TargetLanguageId\">" + prevTargetLanguageID + "</tellara:value>", "name=\"TargetLanguageId\">" + targetLanguageID + "</tellara:value>");
            }
            else
            {
                // then it is the Jallavik proprietary format, release 2.1 and previous
                return strXliff.Replace("prop-type=\"TargetLanguageId\">" + prevTargetLanguageID + "</prop>", "prop-type=\"TargetLanguageId\">" + targetLanguageID + "</prop>");
            }

        }

        /// <summary>
        /// Serialize start of transmittal skeleton.
        /// </summary>
        private StringBuilder SerializeBegin(string sklBody, string companyName, string contactName, string contactEmail, DateTime timestamp)
        {
            // Built once per instance; later calls return the cached preamble unchanged, so a new
            // timestamp or contact name passed then is ignored.
            try
            {
                if (this.beginXliffHeader == null)
                {
                    StringBuilder sb = new StringBuilder();
                    sb.AppendLine("<!-- ");
                    sb.AppendLine("\tDO NOT MODIFY THIS FILE.");
                    sb.AppendLine("\tThis file contains the source text to be translated into another language.");
                    sb.AppendLine("\tIt is a skeleton file that is required when exporting and importing XLIFF files.");
                    sb.AppendLine("\tTHIS FILE SHOULD NOT BE PROCESSED AS XLIFF.");
                    sb.AppendLine("\tThe format is XLIFF 1.1 because it is a convenient format to use");
                    sb.AppendLine("\tto produce the actual XLIFF file and later to merge in the translated text.");
                    sb.AppendLine(" -->");
                    sb.AppendLine("<xlf:xliff version=\"1.1\" xmlns:xlf=\"urn:oasis:names:tc:xliff:document:1.1\" xmlns:tellara=\"urn:jallavik:xliff\" xmlns:its=\"http://www.w3.org/2005/11/its\">");
                    // The original attribute stays empty and both languages are written as "en";
                    // ReplaceTargetLanguage can rewrite the target attribute afterward.
                    sb.AppendLine("<xlf:file datatype=\"xml\" original=\"\" source-language=\"en\" target-language=\"en\">");

                    // write the header info
                    sb.AppendLine("<xlf:header>");
                    // write the phase block
                    sb.AppendLine("<xlf:phase-group>");
                    // The phase tag is left unclosed so that the optional attributes can follow;
                    // it is closed as a self-closing element below.
                    sb.Append("<xlf:phase phase-name=\"Creation\" process-name=\"Extraction\" tool-id=\"Jallavik\"");
                    sb.Append(" date=\"");
                    sb.Append(FormatDateTimeAsXml(timestamp));
                    sb.Append("\"");

                    // Each optional attribute is written only for a non-empty value. Serialize
                    // passes an empty company and email, so on that path only the contact name can
                    // appear.
                    if (companyName.Length > 0)
                    {
                        sb.Append(" company-name=\"");
                        sb.Append(MakeTextSafe(companyName));
                        sb.Append("\"");
                    }

                    if (contactName.Length > 0)
                    {
                        sb.Append(" contact-name=\"");
                        // The contact name is always HTML-encoded, while the company name and
                        // email go through MakeTextSafe, which encodes only when a '<' is present.
                        sb.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(contactName)); // Tridion requires HTML encoding here
                        sb.Append("\"");
                    }

                    if (contactEmail.Length > 0)
                    {
                        sb.Append(" contact-email=\"");
                        sb.Append(MakeTextSafe(contactEmail));
                        sb.Append("\"");
                    }

                    sb.AppendLine("/>"); // Close phase
                    sb.AppendLine("</xlf:phase-group>");

                    this.beginXliffHeader = sb;
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }

            return this.beginXliffHeader;
        }

        /// <summary>
        /// Serializes non-default header element values.
        /// </summary>
        private StringBuilder SerializeHeaderElements(ILocalizable sourceObject)
        {
            // Writes glossary and reference links, counts, notes and then the tool block, in that
            // order, all inside the header that the preamble left open.
            StringBuilder sb = new StringBuilder();

            try
            {
                // Header elements
                if (sourceObject.ReferenceFiles != null)
                {
                    // Glossaries
                    List<ReferenceFile> glossaries = sourceObject.ReferenceFiles.FindAll(m => m.TypeName.StartsWith("XliffGlossary", StringComparison.OrdinalIgnoreCase));

                    // Type names match by case-insensitive prefix, so "XliffGlossaryTerms" counts
                    // as a glossary, and a file matching neither prefix is left out. Each file
                    // name is HTML-encoded into the href.
                    if (glossaries.Count > 0)
                    {
                        foreach (ReferenceFile referenceFile in glossaries)
                        {
                            sb.AppendFormat("<xlf:glossary><xlf:external-file href=\"{0}\"/></xlf:glossary>", EkFunctions.HtmlEncode(referenceFile.Filename)).AppendLine();
                        }
                    }

                    // References
                    List<ReferenceFile> references = sourceObject.ReferenceFiles.FindAll(m => m.TypeName.StartsWith("XliffReference", StringComparison.OrdinalIgnoreCase));

                    if (references.Count > 0)
                    {
                        foreach (ReferenceFile referenceFile in references)
                        {
                            sb.AppendFormat("<xlf:reference><xlf:external-file href=\"{0}\"/></xlf:reference>", EkFunctions.HtmlEncode(referenceFile.Filename)).AppendLine();
                        }
                    }
                }

                // Counts
                if (sourceObject.Counts != null && sourceObject.Counts.Count > 0)
                {
                    sb.AppendLine("<xlf:count-group name=\"Document-specific counts\">");

                    foreach (CountUnit countUnit in sourceObject.Counts)
                    {
                        // The unit enum name is lowercased for the unit attribute, and every entry
                        // is written as a total count.
                        sb.AppendFormat("<xlf:count count-type=\"total\" unit=\"{0}\">", countUnit.Unit.ToString().ToLower());
                        sb.Append(countUnit.Count);
                        sb.AppendLine("</xlf:count>");
                    }

                    sb.AppendLine("</xlf:count-group>");
                }

                // Notes
                if (sourceObject.Notes != null)
                {
                    // The language starts as "en" and is declared outside the loop, so a note
                    // whose locale is not enabled reuses the previous note's language. If one note
                    // resolves to "fr" and the next note's locale is not enabled, the second note
                    // also gets "fr".
                    LocaleManager localeManager = new LocaleManager(requestInfo);
                    string language = "en";

                    foreach (NoteData note in sourceObject.Notes)
                    {
                        LocaleData thisLocale = localeManager.GetEnabledLocale(note.LanguageId);
                        if (thisLocale != null)
                        {
                            language = thisLocale.XmlLang;
                        }

                        sb.AppendFormat("<xlf:note xml:lang=\"{0}\" from=\"{1}\">", language, note.Author).AppendLine();
                        // The note text is HTML-encoded before it is placed in the element.
                        sb.Append(EkFunctions.HtmlEncode(note.NoteText));
                        sb.AppendLine("</xlf:note>");
                    }
                }

                // Jallavik Proprietary properties
                sb.Append(this.SerializeJallavikProperties(sourceObject.LocalizableType, sourceObject.LanguageId, sourceObject.Properties));
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }

            return sb;
        }

        /// <summary>
        /// Serialize middle block before actual XLIFF content.
        /// </summary>
        private StringBuilder SerializeMiddle()
        {
            try
            {
                // Cached like the preamble: the same two lines close the header and open the body
                // for every skeleton this instance builds.
                if (endHeaderBeginBody == null)
                {
                    StringBuilder sb = new StringBuilder();

                    // close header tag and open body tag
                    sb.AppendLine("</xlf:header>");
                    sb.AppendLine("<xlf:body>");

                    // save to class global to re-use
                    endHeaderBeginBody = sb;
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }

            return endHeaderBeginBody;
        }

        /// <summary>
        /// Serialize end of transmittal skeleton.
        /// </summary>
        private StringBuilder SerializeEnd()
        {
            try
            {
                // Closes the three elements still open at this point: the body, the file and the
                // root xliff element.
                if (endBodyXliff == null)
                {
                    StringBuilder sb = new StringBuilder();

                    // close body
                    sb.AppendLine("</xlf:body>");

                    // close file tag
                    sb.AppendLine("</xlf:file>"); // close the file element

                    // combine
                    sb.AppendLine("</xlf:xliff>");

                    // save to global to re-use
                    endBodyXliff = sb;
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }

            return endBodyXliff;
        }

        /// <summary>
        /// Writes the tool block that DeserializeHeader looks for first. Extra properties follow as
        /// tellara:value elements in list order, and a null list adds none.
        /// </summary>
        private string SerializeJallavikProperties(LocalizableCmsObjectType transType, int languageID, List<NameValueString> properties)
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("<xlf:tool tool-id=\"Jallavik\" tool-name=\"Jallavik\" tool-company=\"Jallavik\">");
            sb.AppendLine("<tellara:value name=\"CmsTranslatableType\">" + transType.ToString() + "</tellara:value>");
            sb.AppendLine("<tellara:value name=\"SourceLanguageId\">" + languageID + "</tellara:value>");
            // This gets the same value as SourceLanguageId. Because this output contains
            // <tellara:value, ReplaceTargetLanguageID takes its profile branch; for example, it
            // turns name="TargetLanguageId">1033</tellara:value> into
            // name="TargetLanguageId">1036</tellara:value>.
            sb.AppendLine("<tellara:value name=\"TargetLanguageId\">" + languageID + "</tellara:value>");

            if (properties != null)
            {
                foreach (NameValueString property in properties)
                {
                    sb.AppendLine("<tellara:value name=\"" + property.Name + "\">" + property.Value + "</tellara:value>");
                }
            }

            sb.AppendLine("</xlf:tool>");

            return sb.ToString();
        }

        #endregion

        #region Helpers

        internal int GetValueAsInt(XPathNavigator nav, string xpath, int defaultValue)
        {
            try
            {
                // When no node matches, SelectSingleNode returns null and the property access
                // throws, so a missing node and unparsable text both end in defaultValue.
                return (nav.SelectSingleNode(xpath, ns).ValueAsInt);
            }
            catch (Exception)
            {
                return defaultValue;
            }
        }

        internal long GetValueAsLong(XPathNavigator nav, string xpath, long defaultValue = 0)
        {
            try
            {
                // Same rules as GetValueAsInt, for 64-bit values; defaultValue is 0 when omitted.
                return (nav.SelectSingleNode(xpath, ns).ValueAsLong);
            }
            catch (Exception)
            {
                return defaultValue;
            }
        }

        internal string GetValueAsString(XPathNavigator nav, string xpath, string defaultValue = "")
        {
            try
            {
                // InnerXml keeps child markup and escapes, so a value stored as a &amp; b comes
                // back with &amp; intact, not as a single ampersand. A missing node yields
                // defaultValue.
                return (nav.SelectSingleNode(xpath, ns).InnerXml);
            }
            catch (Exception)
            {
                return defaultValue;
            }
        }

        internal XPathNodeIterator Select(XPathNavigator nav, string xpath)
        {
            // Unlike the Get helpers, these two catch nothing, so an invalid xpath or an
            // unresolved prefix throws to the caller; SelectSingleNode returns null when nothing
            // matches.
            return nav.Select(xpath, ns);
        }

        internal XPathNavigator SelectSingleNode(XPathNavigator nav, string xpath)
        {
            return nav.SelectSingleNode(xpath, ns);
        }

        internal static string FormatDateTimeAsXml(DateTime dt)
        {
            // The "s" pattern writes year-month-day, a T, then hours, minutes and seconds, with no
            // fraction or offset, the same in every culture, so the DateTime's kind is not
            // recorded.
            return dt.ToString("s");
        }

        internal static string MakeTextSafe(string text)
        {
            // Encoding happens only when a '<' is present; text such as "A & B" without one is
            // returned unchanged.
            if (text.Contains("<"))
            {
                return Jallavik.Cms.Common.EkFunctions.HtmlEncode(text);
            }
            else
            {
                return text;
            }
        }

        /// <summary>
        /// First removes every processing instruction starting with &lt;?xml, in any letter case,
        /// up to the nearest ?&gt;. Then it encodes bare ampersands: "A &amp; B" becomes "A
        /// &amp;amp; B", "&amp;#169;" and "&amp;lt;" stay as they are, and "&amp;copy;" becomes
        /// "&amp;amp;copy;" because only numeric references and the five XML entities are
        /// recognized.
        /// </summary>
        internal static string MakeHtmlSafe(string html)
        {
            // Strip out XML processing instructions (e.g. <?xml </xml?>)
            html = Regex.Replace(html, @"<\?xml[\s\S]*?\?>", string.Empty, RegexOptions.IgnoreCase);

            // Account for any ampersands that were not encoded.
            html = Regex.Replace(html, @"&(?!#|amp;|lt;|gt;|quot;|apos;)", "&amp;");

            return html;
        }

        #endregion
    }
}
