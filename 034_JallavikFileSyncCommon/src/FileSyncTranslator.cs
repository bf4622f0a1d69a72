using ClassicFiles = Microsoft.Synchronization.Files;
using ExtendedFiles = Microsoft.Synchronization.Files.Extended;
namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Translate between FileSyncOptions, SkipReason pairs of ec2012 and classic versions that lack commonality.
    /// </summary>
    public static class FileSyncTranslator
    {
        /// <summary>
        /// Translate classic FileSyncOptions to the internal type
        /// </summary>
        /// <param name="options"></param>
        /// <returns></returns>
        public static EkFileSyncOptions TranslateClassic(ClassicFiles.FileSyncOptions options)
        {
            // A plain enum cast keeps the numeric value, so it is only correct while both enums
            // give the same flag the same number.
            return (EkFileSyncOptions) options;
        }

        /// <summary>
        /// Translate hash mode FileSyncOptions to the internal type
        /// </summary>
        /// <param name="options"></param>
        /// <returns></returns>
        public static EkFileSyncOptions TranslateHashMode(ExtendedFiles.FileSyncOptions options)
        {
            // Same numeric cast as the classic overload; values this enum lacks pass through
            // unnamed.
            return (EkFileSyncOptions) options;
        }

        /// <summary>
        /// Attempt to translate an internal class to the classic version
        /// </summary>
        /// <param name="options"></param>
        /// <returns></returns>
        public static ClassicFiles.FileSyncOptions TranslateClassic(EkFileSyncOptions options)
        {
            // The cast never fails, so an internal value with no classic counterpart is returned
            // as an undefined number.
            return (ClassicFiles.FileSyncOptions) options;
        }

        /// <summary>
        /// Attempt to translate an internal class to the hash mode version
        /// </summary>
        /// <param name="options"></param>
        /// <returns></returns>
        public static ExtendedFiles.FileSyncOptions TranslateHashMode(EkFileSyncOptions options)
        {
            return (ExtendedFiles.FileSyncOptions) options;
        }

        /// <summary>
        /// Translate classic SkipReason to the internal enum
        /// </summary>
        /// <param name="reason"></param>
        /// <returns></returns>
        public static FileSyncSkipReason TranslateClassic(ClassicFiles.SkipReason reason)
        {
            // Skip reasons are mapped by underlying number, not by name.
            return (FileSyncSkipReason) reason;
        }

        /// <summary>
        /// Translate hash mode SkipReason to the internal enum
        /// </summary>
        /// <param name="reason"></param>
        /// <returns></returns>
        public static FileSyncSkipReason TranslateHashMode(ExtendedFiles.SkipReason reason)
        {
            return (FileSyncSkipReason) reason;
        }

        /// <summary>
        /// Attempt to translate an internal skip reason to the classic version
        /// </summary>
        /// <param name="reason"></param>
        /// <returns></returns>
        public static ClassicFiles.SkipReason TranslateClassic(FileSyncSkipReason reason)
        {
            // An internal reason absent from the classic enum comes back as an undefined value
            // rather than throwing.
            return (ClassicFiles.SkipReason) reason;
        }

        /// <summary>
        /// Attempt to translate an internal skip reason to the hash mode version
        /// </summary>
        /// <param name="reason"></param>
        /// <returns></returns>
        public static ExtendedFiles.SkipReason TranslateHashMode(FileSyncSkipReason reason)
        {
            // Relies on the internal and extended numbering matching, like the other casts here.
            return (ExtendedFiles.SkipReason) reason;
        }
    }
}
