/*
 * Writes text lines to one shared log file through static members. A message is kept only if its
 * level is at or above the configured Level, and nothing is written when Level is Off. The writer
 * opens lazily on the first write: LogFile can set the path, and otherwise EkDAVlog.txt is placed
 * beside the assembly whose CodeBase was recorded on the first passing WriteMessage. Before each
 * write the file's length is compared with FileSize, and a longer file is rotated into numbered
 * backups. Each line is flushed at once, and a failed open leaves no writer, so messages are
 * skipped.
 */
using System;
using System.IO;
using System.Reflection;
using System.Text;
using System.Web;

namespace Jallavik.ASM.EkDavProtocol.Logger
{
    /// <summary>
    /// Order matters: WriteMessage passes a message when Level &lt;= its level, so Warn lets Warn,
    /// Error and Fatal through, while All passes everything.
    /// </summary>
    public enum LogLevel
    {
        All,
        Debug,
        Info,
        Warn,
        Error,
        Fatal,
        Off
    }
    
    public class FileLogger
    {
        private static LogLevel logLevel = LogLevel.Error;
        private static string filePath;
        private static FileInfo logFileInfo;
        /// <summary>
        /// This limit is in bytes and is compared with the open stream's length before a write, so
        /// a file can grow past it by one message.
        /// </summary>
        private static long maxLogFileSize = 102400; /* Default = 100K */
        private static int maxLogFiles = 1;
        private static string assemblyLocation = null;
        private static StreamWriter writer;

        private FileLogger()
		{
		}

        /// <summary>
        /// Example with MaxBackups 3: delete .3, rename .2 to .3 and .1 to .2, move the live file
        /// to .1, then reopen an empty live file. With the default of 1, only .1 is replaced.
        /// </summary>
        private static void AppendLogger()
		{
			writer.Close();

			if (File.Exists(filePath + "." + maxLogFiles))
            {
                File.Delete(filePath + "." + maxLogFiles);
            }

			for (int n = (maxLogFiles - 1); n >= 1; --n)
			{
                if (File.Exists(filePath + "." + n))
                {
                    File.Move(filePath + "." + n, filePath + "." + (n + 1));
                }
			}

            logFileInfo.MoveTo(filePath + ".1");
            
            logFileInfo = new FileInfo(filePath);
			writer = logFileInfo.AppendText();
        }

        /// <summary>
        /// Decodes the byte range as UTF-8 and logs it at the given level; the parameter shadows
        /// the static field of the same name.
        /// </summary>
        internal static void AppendLogger(byte [] messageBytes, int index, int count, LogLevel logLevel)
        {
            UTF8Encoding encoding = new UTF8Encoding();
            WriteMessage(encoding.GetString(messageBytes, index, count), logLevel);
        }

        private static void CreateLogger()
        {
			try
			{
				if (writer != null)
				{
						writer.Close();
				}

				// Without a path, one is built from the directory part of the recorded CodeBase
				// URI. Any exception here, including a path that stays null, leaves writer null.
				if (filePath == null)
				{
					int lastSlash = assemblyLocation.LastIndexOf('/');
					Uri filepath = new Uri(assemblyLocation.Substring(0, lastSlash + 1) + "EkDAVlog.txt");
					if (filepath.IsFile)
					{
						filePath = filepath.LocalPath;
					}
				}

                logFileInfo = new FileInfo(filePath);
				writer = logFileInfo.AppendText();
			}
			catch
			{
				writer = null;
			}
        }

        internal static string CallingAssembly
        {
            get { return FileLogger.assemblyLocation; }
            set { FileLogger.assemblyLocation = value; }
        }

        public static long FileSize
		{
			get { return maxLogFileSize; }
            set { maxLogFileSize = value; }
		}

        public static LogLevel Level
        {
            get { return logLevel; }
            set { logLevel = value; }
        }

        public static String LogFile
        {
            get { return filePath; }
            set 
            {    
                filePath = value;
                // Opens the new file at once unless logging is Off; with Off, the path is only
                // stored.
                if (logLevel != LogLevel.Off)
                {
                    CreateLogger();
                }
            }
        }

        private static StreamWriter LogWriter
        {
            get
            {
                // This retries on every write while no writer exists, so a failed open is
                // attempted again next time.
                if (writer == null)
                {
                    CreateLogger();
                }

                /* Check the size of the log file. If it's greater than the 
                 * Max log size, rotate it out and make a new one. */

				if ((writer != null) && (writer.BaseStream != null) && (writer.BaseStream.Length > maxLogFileSize))
				{
					AppendLogger();
				}

                return writer;
            }
        }

        public static int MaxBackups
		{
			get { return maxLogFiles; }
            set { maxLogFiles = value; }
		}

        public static void WriteMessage(String message)
        {
            WriteMessage(message, LogLevel.Info);
        }

        public static void WriteMessage(String message, LogLevel level)
        {
			if ((logLevel != LogLevel.Off) && 
                (logLevel <= level))
            {
                if (assemblyLocation == null)
                {
                    assemblyLocation = Assembly.GetCallingAssembly().CodeBase;
                }

				StreamWriter myWriter = LogWriter;

				if (myWriter != null)
				{
					myWriter.WriteLine(message);
					myWriter.Flush();
				}
            }
        }
    }
}
