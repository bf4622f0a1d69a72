/*
 * Wraps a WCF channel made by a ChannelFactory for use in a using block: the constructor opens the
 * channel and Dispose shuts it down.
 */
using System;
using System.ServiceModel;

namespace Jallavik.FileSync.Common
{
    public class RemotingClient<T> : IDisposable
    {
        public RemotingClient(ChannelFactory<T> factory)
        {
            // The channel must also be an ICommunicationObject, or ArgumentException is thrown
            // before Open is attempted.
            Client = factory.CreateChannel();
            ICommunicationObject commObject = Client as ICommunicationObject;

            if(commObject == null)
            {
                throw new ArgumentException(typeof(T).GetType().ToString() + " Can not be used as an ICommunicationObject");
            }

            commObject.Open();
        }

        public T Client { get; set; }

        #region IDisposable Members

        public void Dispose()
        {
            ICommunicationObject commObject = Client as ICommunicationObject;
            // Closing a faulted channel throws, so a faulted one is aborted instead, and one
            // already closed is left alone.
            if(commObject.State == CommunicationState.Faulted)
            {
                commObject.Abort();
            }
            else
            {
                if(commObject.State != CommunicationState.Closed)
                {
                    commObject.Close();
                }
            }
        }

        #endregion
    }
}
