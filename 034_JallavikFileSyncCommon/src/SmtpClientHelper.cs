/*
 * Sends exception reports as email through one static SmtpClient, which the static constructor
 * configures once from CommonConfig together with a MessageState loaded from a binary cache file.
 * SendAsync runs SendSync on a delegate's BeginInvoke thread. SendSync checks its inputs, the
 * network and the config, then builds a subject and skips it if that subject was already recorded.
 * Otherwise it attaches event log text and compressed logs, then sends the mail or queues it for
 * SendErrorEmails. SaveState and Dispose write the state back to the same file, so recorded
 * subjects persist across runs. If any configuration step throws, SMTP stays disabled and SendSync
 * returns ParameterValidationFailed for every call.
 */
using Jallavik.Sync.Framework;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Net;
using System.Net.Mail;
using System.Runtime.Remoting.Messaging;
using System.Text;
using System.Linq;

namespace Jallavik.FileSync.Common {
    public sealed class SmtpClientHelper {
        /// <summary>
        /// Result codes of SendSync. Only the value returned from the delegate reaches
        /// SendSyncCallBack, and that callback discards it, so callers of SendAsync never see these
        /// codes.
        /// </summary>
        public enum MessageSendStatus {
            Unknown = 0,
            NotInJallavikNetwork,
            AlreadySent,
            SentSuccessfully,
            ParameterValidationFailed,
            SendFailure,
            MailScheduledForLater,
            CEIPDisabledInConfigFile,
            ErrorInfoSendDisabledInConfigFile,
            InvalidCEIPKey,
        }

        /// <summary>
        /// Binary-serialized into the cache file. Only the subject list is written. Scheduled mail
        /// is NonSerialized, so it is lost when the process stops, and static lock fields are never
        /// serialized.
        /// </summary>
        [Serializable]
        public class MessageState {
            private List<string> _exceptionSubjects;

            [NonSerialized]
            private static object _exceptionSubjectsSyncLock = new object();

            [NonSerialized]
            private List<MailMessage> _scheduledEmails;

            [NonSerialized]
            private static object _scheduledEmailsSyncLock = new object();

            /// <summary>
            /// Must run after loading and before either list is used. It creates only the lists
            /// that are null, so subjects loaded from the file are kept.
            /// </summary>
            public void Initialize() {
                // Deserialized object members are Null.
                if (null == this._exceptionSubjects) {
                    this._exceptionSubjects = new List<string>();
                }

                // Transient members are Null.
                if (null == this._scheduledEmails) {
                    this._scheduledEmails = new List<MailMessage>();
                }
            }

            public List<string> ExceptionSubjects {
                get { return this._exceptionSubjects; }
            }

            /// <summary>
            /// Static, so every MessageState instance shares this one lock rather than each having
            /// its own.
            /// </summary>
            public static object ExceptionSubjectsSyncLock {
                get { return MessageState._exceptionSubjectsSyncLock; }
            }

            public List<MailMessage> ScheduledEmails {
                get { return this._scheduledEmails; }
            }

            public static object ScheduledEmailsSyncLock {
                get { return MessageState._scheduledEmailsSyncLock; }
            }
        }

        /// <summary>
        /// Name of the file that holds MessageState between runs. Initialize reads it, and
        /// SaveState and Dispose write it.
        /// </summary>
        private const string _stateFileName = "jallavik_intern_ceip_nospam.cache";
        private static System.Net.Mail.SmtpClient objSmtpClient;
        /// <summary>
        /// Set only after the client object exists, and cleared again if any later configuration
        /// step throws.
        /// </summary>
        private static bool _smtpEnabled = false;
        /// <summary>
        /// Re-entry guard for SendErrorEmails. It is set before the drain loop and cleared in its
        /// finally block.
        /// </summary>
        private static bool _sendingEmails = false;
        /// <summary>
        /// Holds the network check result under one key, so that while the entry is cached, later
        /// calls skip the DNS lookups.
        /// </summary>
        private static DataCacheHelper<string, bool?> _privacyValidationCacheHelper = new DataCacheHelper<string, bool?>(60, null);

        private static MessageState _state = null;
        /// <summary>
        /// Receives the name of each compressed log copy attached by AttachCompressedLogFileToEmail
        /// when it differs from the original log.
        /// </summary>
        private static List<string> _tempFilesCreated = new List<string>();

        /// <summary>
        /// Runs once, before the first use of any static member, so the client and state are ready
        /// or SMTP is disabled.
        /// </summary>
        static SmtpClientHelper() {
            SmtpClientHelper.Initialize();
        }

        private static void Initialize() {
            try {
                SmtpClientHelper.objSmtpClient = new System.Net.Mail.SmtpClient("relay-host.example");
                _smtpEnabled = true;

                // Explicit credentials are used only when both the user name and the password are
                // non-empty. Otherwise the process account's default network credentials are used.
                if (!string.IsNullOrEmpty(CommonConfig.CEIPSmtpUserName()) &&
                    !string.IsNullOrEmpty(CommonConfig.CEIPSmtpPassword())) {
                    SmtpClientHelper.objSmtpClient.Credentials = new NetworkCredential(
                        CommonConfig.CEIPSmtpUserName(),
                        CommonConfig.CEIPSmtpPassword());
                } else {
                    SmtpClientHelper.objSmtpClient.Credentials = CredentialCache.DefaultNetworkCredentials;
                }

                // The fixed relay host is kept only when inside the internal network and the
                // configured server is "localhost". Outside the network, "localhost" would replace
                // it like any other configured name.
                if (!(SmtpClientHelper.WithinJallavikNetwork() && "localhost" == CommonConfig.CEIPSmtpServer())) {
                    SmtpClientHelper.objSmtpClient.Host = CommonConfig.CEIPSmtpServer();
                }

                SmtpClientHelper.objSmtpClient.EnableSsl = CommonConfig.CEIPSmtpEnableSSL();
                SmtpClientHelper.objSmtpClient.Port = CommonConfig.CEIPSmtpPortNo();
                // If this load throws, or returns null so that the next call throws, the catch
                // below disables SMTP.
                SmtpClientHelper._state = ObjectSerializer.DeSerializeObjectFromBinaryFile<MessageState>(SmtpClientHelper._stateFileName, false);
                SmtpClientHelper._state.Initialize();
                ConsoleWriter.WriteLine("startup", "De-Serialized & Initialized service state from file.");
            } catch (System.Exception ex) {
                // Later SendSync calls see this flag and refuse to send.
                _smtpEnabled = false;
                ConsoleWriter.WriteLine(ex);
            }
        }

        public static bool SendingEmails() {
            return _sendingEmails;
        }

        public static bool HaveAnythingToSend() {
            return (null != _state && Safe.List(_state.ScheduledEmails));
        }

        public static bool AllowedToSend() {
            return (! SmtpClientHelper.EmailIsNotBeingSentWithinNormalHours());
        }

        /// <summary>
        /// Drains queued mail from the last index down to zero. This lets RemoveAt(i) run without
        /// shifting the items not yet sent: with three queued, index 2 goes first, then 1, then 0.
        /// If a Send throws, the loop stops, the unsent mail stays queued, the exception is
        /// swallowed, and the finally block clears the flag.
        /// </summary>
        public static void SendErrorEmails() {
            try {
                if (_sendingEmails) {
                    return;
                }

                if (SmtpClientHelper.EmailIsNotBeingSentWithinNormalHours()) {
                    return;
                }

                try {
                    _sendingEmails = true;

                    for (int i = _state.ScheduledEmails.Count - 1; i > -1; i--) {
                        SmtpClientHelper.objSmtpClient.Send(_state.ScheduledEmails[i]);

                        // Only the removal is locked. The Send call runs outside the lock, so
                        // other threads can queue mail during a send.
                        lock (MessageState.ScheduledEmailsSyncLock) {
                            _state.ScheduledEmails.RemoveAt(i);
                        }
                    }
                } finally {
                    _sendingEmails = false;
                }
            } catch { }
        }

        /// <summary>
        /// Returns false, so AllowedToSend returns true, SendErrorEmails never exits early here,
        /// and SendSync sends at once instead of queuing.
        /// </summary>
        public static bool EmailIsNotBeingSentWithinNormalHours() {
            return false;
        }

        /// <summary>
        /// Resolves an internal host name. The result is false if the lookup throws, yields no
        /// addresses, or no address text contains the prefix below. Next it resolves the relay
        /// host, and that lookup must also yield addresses. Each outcome is cached, and a cached
        /// false is returned just like a cached true.
        /// </summary>
        public static bool WithinJallavikNetwork() {
            bool? value = null;
            if ( _privacyValidationCacheHelper.GetCachedItem("within_jallavik_network", ref value) && value.HasValue ) {
                return value.Value;
            }

            IPAddress[] ipAdresses = null; // This listing will most likely be reachable from all internal boxes.
            try {
                ipAdresses = Dns.GetHostAddresses("intranet.example");
            } catch { }

            if (null == ipAdresses || ipAdresses.Length  == 0) {
                _privacyValidationCacheHelper.AddToCache("within_jallavik_network", false);
                return false;
            }

            // The prefix test is a substring search on the address text, so a match anywhere in
            // the string counts.
            var jallavikNetworkIp = ipAdresses.Where(p => p.ToString().IndexOf("192.168.0") > -1).FirstOrDefault();
            if (null == jallavikNetworkIp) {
                _privacyValidationCacheHelper.AddToCache("within_jallavik_network", false);
                return false;
            }

            // The IP of the box that you are on.
            ipAdresses = null;
            try {
                ipAdresses = Dns.GetHostAddresses("relay-host.example");
            } catch { }

            if (null == ipAdresses || ipAdresses.Length == 0) {
                _privacyValidationCacheHelper.AddToCache("within_jallavik_network", false);
                return false;
            }

            _privacyValidationCacheHelper.AddToCache("within_jallavik_network", true);
            return true;
        }

        public static void SendAsync(string message, System.Exception ex) {
            // Start the send through another thread to minimize impact on main EWS workflow.
            Func<string, Exception, MessageSendStatus> messageSender = new Func<string, Exception, MessageSendStatus>(SmtpClientHelper.SendSync);
            // The callback is needed so that EndInvoke runs and any exception from SendSync is
            // caught and logged there instead of being lost.
            messageSender.BeginInvoke(message, ex, new AsyncCallback(SmtpClientHelper.SendSyncCallBack), null);
        }

        private static void SendSyncCallBack(IAsyncResult result) {
            // The cast recovers the original delegate, which EndInvoke must be called on.
            AsyncResult asyncResult = (AsyncResult)result;
            try {
                if (null != asyncResult.AsyncDelegate) {
                    Func<string, Exception, MessageSendStatus> messageSender = (Func<string, Exception, MessageSendStatus>)asyncResult.AsyncDelegate;
                    messageSender.EndInvoke(result);
                }
            } catch (System.Exception ex) {
                ConsoleWriter.WriteLine(ex);
            }
        }

        /// <summary>
        /// Sends run in order: validation, then network and config checks, subject building and
        /// deduplication, body and attachments, then send or queue. The finally block cleans up on
        /// every path, including the early AlreadySent return.
        /// </summary>
        public static MessageSendStatus SendSync(string message, System.Exception ex) {
            if (!SmtpClientHelper._smtpEnabled || ((null == ex) || (string.IsNullOrEmpty(message)))) {
                return MessageSendStatus.ParameterValidationFailed;
            }

            // Outside the internal network, three config checks must pass in turn, and each
            // failure returns its own status. Inside the network, all three are skipped.
            if (!SmtpClientHelper.WithinJallavikNetwork()) {
                if (!CommonConfig.EnableEWSCEIP()) {
                    DebugWriter.WriteLine("ceip", "CEIP is disabled in config file, exiting.");
                    return MessageSendStatus.CEIPDisabledInConfigFile;
                }

                if (!CommonConfig.SendErrorInfoToJallavik()) {
                    DebugWriter.WriteLine("ceip", "SendErrorInfoToJallavik is disabled in config file, exiting.");
                    return MessageSendStatus.ErrorInfoSendDisabledInConfigFile;
                }

                if (CommonConfig.CEIPKey() != "{00000000-0000-0000-0000-000000000000}") {
                    DebugWriter.WriteLine("ceip", "Invalid CEIP key in config file, exiting.");
                    return MessageSendStatus.InvalidCEIPKey;
                }
            }

            MailMessage email = null;
            string compressedFile = null;
            try {
                // Assemble more information for our engineers.
                string fileName = System.Reflection.Assembly.GetExecutingAssembly().Location;
                string folderPath = Path.GetDirectoryName(fileName);
                string productVersion = null;
                string buildVersion = null;
                JallavikVersionHelper.GetProductAndBuildVersion(folderPath, out productVersion, out buildVersion);

                // Build the awesome text.
                string subject = string.Format("[{0}] [{1}] EWS Exception: {2}", Dns.GetHostName(), buildVersion, ex.Message).Replace("\r", " ").Replace("\n", " ");
                // The subject holds the host, the build and the exception message, with line
                // breaks turned into spaces. A subject over 78 characters is cut to 70 plus "...",
                // so a 100-character subject becomes 73 characters.
                if (subject.Length > 78) {
                    subject = subject.Substring(0, 70) + "...";
                }

                // A subject is recorded only after a successful send or after queuing. A failed
                // send can therefore retry later. Two exceptions whose subjects share the same
                // first 70 characters count as one.
                if (SmtpClientHelper._state.ExceptionSubjects.Contains(subject)) {
                    return MessageSendStatus.AlreadySent;
                }

                // The body is the caller's message, then install folder, user profile, account,
                // footer lines, optional product and build versions, and last the event log
                // entries.
                StringBuilder msgBuilder = new StringBuilder();
                msgBuilder.Append(message);
                msgBuilder.Append("\r\n\r\nEWS Install Folder: " + Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location));
                msgBuilder.Append("\r\nUser Profile Folder: " + Environment.GetFolderPath(Environment.SpecialFolder.UserProfile));
                msgBuilder.Append("\r\nUser Name: " + string.Format("{0}\\{1}", Environment.UserDomainName, Environment.UserName));
                msgBuilder.Append("\r\nThis email is meant for debugging purposes only.");
                msgBuilder.Append("\r\nThis email is ONLY generated for servers WITHIN the jallavik internal network.");
                msgBuilder.Append("\r\n\r\nRegards,");
                msgBuilder.Append("\r\nEWS instance on " + Dns.GetHostName());
                if (!string.IsNullOrEmpty(productVersion)) {
                    msgBuilder.Append(", Version: " + productVersion);
                }
                if (!string.IsNullOrEmpty(buildVersion)) {
                    msgBuilder.Append(", Build: " + buildVersion);
                }
                msgBuilder.Append("\r\n\r\n");
                AppendEventLogEntries(msgBuilder);

                email = new MailMessage();
                email.Subject = subject;
                // The sender address is formed from the local host name.
                email.From = new System.Net.Mail.MailAddress(string.Format("ews@{0}.com", Dns.GetHostName()));
                email.To.Add(new System.Net.Mail.MailAddress("sync-errors@mail.example"));
                email.Body = msgBuilder.ToString();
                email.Priority = System.Net.Mail.MailPriority.Low;

                // We often need to inspect logs with our users. They contain lots of important information.
                // Attach a compressed version to the email.
                if (Directory.Exists(SimpleFileLogger.LogFolderName)) {
                    // First try to find error logs.
                    string logFile = SimpleFileLogger.LogFolderName + "errors.log";
                    // Up to three logs are attached. The first is the error log, or the test log
                    // if there is no error log. The second is the current daily log, or the
                    // previous one. The third is the memory dump.
                    if (!File.Exists(logFile)) {
                        logFile = SimpleFileLogger.LogFolderName + "test.log";
                        if (File.Exists(logFile)) {
                            // We found the test log.
                            compressedFile = SmtpClientHelper.AttachCompressedLogFileToEmail(email, logFile);
                        }
                    } else {
                        // We found the error log.
                        compressedFile = SmtpClientHelper.AttachCompressedLogFileToEmail(email, logFile);
                    }

                    // Look for daily log files.
                    logFile = SimpleFileLogger.GetCurrentLogFileName();
                    if (File.Exists(logFile)) {
                        compressedFile = SmtpClientHelper.AttachCompressedLogFileToEmail(email, logFile);
                    } else {
                        logFile = SimpleFileLogger.GetPreviousLogFileName();
                        if (File.Exists(logFile)) {
                            compressedFile = SmtpClientHelper.AttachCompressedLogFileToEmail(email, logFile);
                        }
                    }

                    // Unbuffered logging.
                    logFile = SimpleFileLogger.LogFolderName + "MemoryLogDump.debug";
                    if (File.Exists(logFile)) {
                        compressedFile = SmtpClientHelper.AttachCompressedLogFileToEmail(email, logFile);
                    }
                }

                // Next.
                if (EmailIsNotBeingSentWithinNormalHours()) {
                    // Queuing also records the subject, so the same exception is not queued twice.
                    lock (MessageState.ScheduledEmailsSyncLock) {
                        _state.ScheduledEmails.Add(email);
                    }

                    lock (MessageState.ExceptionSubjectsSyncLock) {
                        _state.ExceptionSubjects.Add(subject);
                    }

                    return MessageSendStatus.MailScheduledForLater;
                }

                // Synchronous send. If it throws, the subject stays unrecorded and the method
                // falls through to SendFailure.
                objSmtpClient.Send(email);

                lock (MessageState.ExceptionSubjectsSyncLock) {
                    _state.ExceptionSubjects.Add(subject);
                }

                return MessageSendStatus.SentSuccessfully;
            }
            catch { // This is error handling code, we want all errors in the method to be ignored.
            }
            finally {
                // The message is disposed before the compressed file is deleted. Disposing
                // releases the attachments' file streams, so the delete is not blocked by an open
                // handle.
                if (null != email) {
                    email.Dispose();
                }

                try {
                    if (!string.IsNullOrEmpty(compressedFile)) {
                        if (File.Exists(compressedFile)) {
                            File.Delete(compressedFile);
                        }
                    }
                }
                catch { }
            }

            // Reached only when something in the try block threw.
            return MessageSendStatus.SendFailure;
        }

        /// <summary>
        /// Lists the first five Error or Warning entries of the Application log, in the order the
        /// Entries collection enumerates them. Other entry types are skipped and do not count
        /// toward the five. Any failure, such as no access to the log, is swallowed and leaves
        /// whatever text was already appended.
        /// </summary>
        private static void AppendEventLogEntries(StringBuilder messageBuilder) {
            // http://stackoverflow.com/questions/1367501/event-log-asp-net
            try {
                using (EventLog eventLog = new EventLog("Application")) {
                    messageBuilder.Append("The last 5 application event log errors/ warnings if any present are noted below:\r\n\r\n");
                    int errorsListed = 0;
                    foreach (EventLogEntry oRow in eventLog.Entries) {
                        if (errorsListed == 5) {
                            break;
                        }

                        if (
                            oRow.EntryType == EventLogEntryType.Error
                            || oRow.EntryType == EventLogEntryType.Warning
                        ) {
                            messageBuilder.AppendFormat("\r\n\r\n{0}. ", errorsListed + 1);
                            // Blank-line pairs are removed so each entry stays compact under its
                            // number.
                            messageBuilder.Append(oRow.Message.Replace("\r\n\r\n", ""));
                            errorsListed++;
                        }
                    }
                }
            } catch { }
        }

        /// <summary>
        /// Compresses the log. When compression works, the copy is attached only if it is under
        /// 1,000,000 bytes. When it fails, the size of the original log decides, and the file named
        /// by the helper's output is attached. Errors are printed and give null.
        /// </summary>
        private static string AttachCompressedLogFileToEmail(MailMessage email, string logFileFullName) {
            try {
                // http://stackoverflow.com/questions/204263/how-to-tar-gz-or-zip-and-then-untar-ungzip-files-and-folders-with-c-sharp
                CompressionOutput compressedFile = CompressionHelper.CompressFile(new FileInfo(logFileFullName));
                if (compressedFile.Compressed) {
                    if (new FileInfo(compressedFile.FileName).Length < 1000000) {

                        System.Net.Mail.Attachment attachment = new System.Net.Mail.Attachment(compressedFile.FileName);
                        email.Attachments.Add(attachment);
                        if (compressedFile.FileName != logFileFullName) { // Delete if different than original file.
                            _tempFilesCreated.Add(compressedFile.FileName);
                        }
                    }
                } else {
                    // This branch checks the size of the original log, but attaches the name
                    // returned by the compression helper.
                    if (new FileInfo(logFileFullName).Length < 1000000) {
                        // Just attach the file as is. It's small enough.
                        System.Net.Mail.Attachment attachment = new System.Net.Mail.Attachment(compressedFile.FileName);
                        email.Attachments.Add(attachment);
                    }
                }

                // The returned name is the compressed copy even when nothing was attached. The
                // caller deletes it, so no name is returned when the original log was used as is.
                return compressedFile.FileName != logFileFullName ? compressedFile.FileName : null;
            } catch (System.Exception ex) {
                Console.WriteLine(ex.ToString());
            }

            return null;
        }

        /// <summary>
        /// Writes to the same file Initialize reads, so subjects recorded so far survive a restart.
        /// </summary>
        public static void SaveState() {
            ObjectSerializer.SerializeToBinaryFile(SmtpClientHelper._stateFileName, SmtpClientHelper._state, false);
        }

        /// <summary>
        /// Saves the state before releasing the shared client. The static client is not recreated
        /// afterward.
        /// </summary>
        public static void Dispose() {
            ObjectSerializer.SerializeToBinaryFile(SmtpClientHelper._stateFileName, SmtpClientHelper._state, false);
            if (null != SmtpClientHelper.objSmtpClient) {
                SmtpClientHelper.objSmtpClient.Dispose();
            }
        }
    }
}
