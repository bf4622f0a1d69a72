using System;
using System.Configuration;
using System.IO;
using System.ServiceModel;

namespace Jallavik.FileSync.Common
{
    /// <summary>Helpers of the file sync: security mode, temp copies of received files, the service binding.</summary>
    public static class FileSyncUtils
    {
        /// <summary>True when the servers authenticate through the Windows domain ("IntegratedSecurity" setting).</summary>
        public static bool IsIntegratedSecurityEnabled()
        {
            bool enabled;
            return bool.TryParse(ConfigurationManager.AppSettings["IntegratedSecurity"], out enabled) && enabled;
        }

        /// <summary>
        /// Copies a received stream into a new temp file (recorded for realFileName) and closes the
        /// stream; returns a stream over the copy, read from its start, when returnStream is set.
        /// </summary>
        public static Stream WriteToTempFile(Stream input, out string tempFilePath, bool returnStream, string realFileName)
        {
            tempFilePath = TempFileHelper.GetTempFileFullName(realFileName);
            using (FileStream output = File.Create(tempFilePath))
            {
                if (input != null)
                {
                    input.CopyTo(output);
                }
            }

            if (input != null)
            {
                input.Dispose();
            }

            return returnStream ? FileStreamCreator.Create(tempFilePath) : null;
        }

        /// <summary>The binding the sync services talk over: HTTP with quotas for large messages.</summary>
        public static BasicHttpBinding GetBindingForCommunication()
        {
            var binding = new BasicHttpBinding();
            binding.MaxReceivedMessageSize = int.MaxValue;
            binding.MaxBufferSize = int.MaxValue;
            binding.ReaderQuotas.MaxArrayLength = int.MaxValue;
            binding.ReaderQuotas.MaxStringContentLength = int.MaxValue;
            binding.SendTimeout = TimeSpan.FromMinutes(30);
            binding.ReceiveTimeout = TimeSpan.FromMinutes(30);
            return binding;
        }
    }

    /// <summary>Opens a client channel of a sync service and closes it (and its factory) again.</summary>
    public class ChannelManager<T> where T : class, IClientChannel
    {
        private ChannelFactory<T> _factory;
        private T _channel;

        public T GetChannel(string url)
        {
            return GetNonStreamedChannel(url);
        }

        public T GetNonStreamedChannel(string url)
        {
            return Open(FileSyncUtils.GetBindingForCommunication(), url);
        }

        /// <summary>A channel that streams its messages (file content).</summary>
        public T GetStreamedChannel(string url)
        {
            BasicHttpBinding binding = FileSyncUtils.GetBindingForCommunication();
            binding.TransferMode = TransferMode.Streamed;
            return Open(binding, url);
        }

        public void Close()
        {
            Close(_channel);
            Close(_factory);
            _channel = null;
            _factory = null;
        }

        private T Open(BasicHttpBinding binding, string url)
        {
            Close();
            _factory = new ChannelFactory<T>(binding, new EndpointAddress(url));
            _channel = _factory.CreateChannel();
            return _channel;
        }

        private static void Close(ICommunicationObject communicationObject)
        {
            if (communicationObject == null)
            {
                return;
            }

            try
            {
                if (communicationObject.State == CommunicationState.Faulted)
                {
                    communicationObject.Abort();
                }
                else
                {
                    communicationObject.Close();
                }
            }
            catch (Exception)
            {
                communicationObject.Abort();
            }
        }
    }
}
