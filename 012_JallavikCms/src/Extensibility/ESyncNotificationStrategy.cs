namespace Jallavik.Cms.Extensibility
{
    using System;
    using System.ServiceModel;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.CoreService;

    /// <summary>
    /// Links CMS eSync events into your service code.
    /// Overriding a method from this class is equivalent to subscribing to an event.
    /// </summary>
    public abstract class ESyncNotificationStrategy : StrategyBase
    {
        /// <summary>
        /// Protected. The system creates and calls the subclasses, and each override acts like one
        /// event subscription.
        /// </summary>
        protected ESyncNotificationStrategy()
        {
        }

        /// <summary>
        /// Specified by peer. Fires before data is sent from the peer server to the local server. You can cancel the operation by setting commandArgs.SyncCancellationArgs.Cancel = true.
        /// </summary>
        /// <param name="details">The more specific details about the sync event. This is more specific sync parameters than the sync profile data alone would give.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        /// <param name="commandArgs" >This parameter has <code>Cancel</code>, a <see cref="System.Boolean"/> that indicates
        /// whether the notification to the peer should be cancelled. Set this in your delegate to cancel the sync process before the call is sent. You should 
        /// also use the <code>CancellationReason</code> parameter to indicate why you're cancelling the process.
        /// </param>        
        public virtual void OnAfterESyncRunStartFromLocal(
            SyncSpecificDetails details, SyncProfile syncProfileData, SyncCommandEventArgs commandArgs)
        {
        }

        /// <summary>
        /// Specified by peer. Fires after data is sent from the peer server to the local server and the sync completes successfully.
        /// </summary>
        /// <param name="details">The more specific details about the sync event. This is more specific sync parameters than the sync profile data alone would give.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>        
        public virtual void OnAfterESyncRunCompleteFromLocal(SyncSpecificDetails details, SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Specified by peer. Fires when sending data from the peer server to the local server results in an error.
        /// </summary>
        /// <param name="ex">The exception.</param>
        /// <param name="details">The more specific details about the sync event. This is more specific sync parameters than the sync profile data alone would give.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>        
        public virtual void OnAfterESyncRunErrorFromLocal(Exception ex, SyncSpecificDetails details, SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Peer side triggered. Fires before the peer backup is started.
        /// </summary>
        /// <param name="peerDetails">The peer server and other connection details. Passwords have been masked for you.</param>
        /// <param name="details">The more specific details about the sync event. This is more specific sync parameters than the sync profile data alone would give.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        public virtual void OnAfterESyncRunStartFromPeer(
            PeerServerDetails peerDetails, SyncSpecificDetails details, SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Peer side triggered. Fires after the peer backup is complete and synchronization should begin.
        /// </summary>
        /// <param name="peerDetails">The peer server and other connection details. Passwords have been masked for you.</param>
        /// <param name="details">The more specific details about the sync event. This is more specific sync parameters than the sync profile data alone would give.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        public virtual void OnAfterESyncRunCompleteFromPeer(
            PeerServerDetails peerDetails, SyncSpecificDetails details, SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Peer side triggered. Fires when synchronization resulted in an exception.
        /// </summary>
        /// <param name="ex">The exception.</param>
        /// <param name="peerDetails">The peer server and other connection details. Passwords have been masked for you.</param>
        /// <param name="details">The more specific details about the sync event. This is more specific sync parameters than the sync profile data alone would give.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        public virtual void OnAfterESyncRunErrorFromPeer(
            Exception ex, PeerServerDetails peerDetails, SyncSpecificDetails details, SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Specified by peer. Fires before database data is sent from the peer server to the local server. You can cancel the operation by setting commandArgs.SyncCancellationArgs.Cancel = true.
        /// </summary>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        /// <param name="commandArgs">This parameter has <code>Cancel</code>, a <see cref="System.Boolean"/> that indicates
        /// whether the notification to the peer should be cancelled. Set this in your delegate to cancel the sync process before the call is sent. You should 
        /// also use the <code>CancellationReason</code> parameter to indicate why you're cancelling the process.
        /// </param>        
        public virtual void OnAfterDatabaseSyncRunStartFromLocal(SyncProfile syncProfileData, SyncCommandEventArgs commandArgs)
        {
        }

        /// <summary>
        /// Specified by peer. Fires after database data is sent from the peer server to the local server and the sync completes successfully.
        /// </summary>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>        
        public virtual void OnAfterDatabaseSyncRunCompleteFromLocal(SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Specified by peer. Fires when sending database data from the peer server to the local server results in an error.
        /// </summary>
        /// <param name="ex">The exception.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>        
        public virtual void OnAfterDatabaseSyncRunErrorFromLocal(Exception ex, SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Peer side triggered. Fires before the peer database sync is executed.
        /// </summary>
        /// <param name="peerDetails">The peer server and other connection details. Passwords have been masked for you.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        public virtual void OnAfterDatabaseSyncRunStartFromPeer(PeerServerDetails peerDetails, SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Peer side triggered. Fires after the peer database sync is finished.
        /// </summary>
        /// <param name="peerDetails">The peer server and other connection details. Passwords have been masked for you.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        public virtual void OnAfterDatabaseSyncRunCompleteFromPeer(PeerServerDetails peerDetails, SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Peer side triggered. Fires after the peer database sync resulted in an error.
        /// </summary>
        /// <param name="ex">The exception.</param>
        /// <param name="peerDetails">The peer server and other connection details. Passwords have been masked for you.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        public virtual void OnAfterDatabaseSyncRunErrorFromPeer(Exception ex, PeerServerDetails peerDetails, SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Local side triggered. Fires before the peer folder sync is executed. You can cancel the folder sync from happening in this method by setting <code>CancelEventArgs.Cancel = true</code>
        /// for the <see cref="System.ComponentModel.CancelEventArgs"/> class of your argument.
        /// </summary>
        /// <param name="folderSyncProfileData">Information about the folder being synchronized.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        /// <param name="commandArgs">This parameter has <code>Cancel</code>, a <see cref="System.Boolean"/> that indicates
        /// whether the notification to the peer should be cancelled. Set this in your delegate to cancel the sync process before the call is sent. You should 
        /// also use the <code>CancellationReason</code> parameter to indicate why you're cancelling the process.
        /// </param>        
        public virtual void OnAfterFolderSyncRunStartFromLocal(
            FolderSyncProfile folderSyncProfileData, SyncProfile syncProfileData, SyncCommandEventArgs commandArgs)
        {
        }

        /// <summary>
        /// Local side triggered. Fires after the peer folder sync is finished.
        /// </summary>
        /// <param name="folderSyncProfileData">Information about the folder being synchronized.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        public virtual void OnAfterFolderSyncRunCompleteFromLocal(FolderSyncProfile folderSyncProfileData, SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Local side triggered. Fires after the peer folder sync resulted in an error.
        /// </summary>
        /// <param name="ex">The exception.</param>
        /// <param name="folderSyncProfileData">Information about the folder being synchronized.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        public virtual void OnAfterFolderSyncRunErrorFromLocal(
            Exception ex, FolderSyncProfile folderSyncProfileData, SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Peer side triggered. Fires before the peer folder sync is executed.
        /// </summary>
        /// <param name="peerDetails">The peer server and other connection details. Passwords have been masked for you.</param>
        /// <param name="folderSyncProfileData">Information about the folder being synchronized.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        public virtual void OnAfterFolderSyncRunStartFromPeer(
            PeerServerDetails peerDetails, FolderSyncProfile folderSyncProfileData, SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Peer side triggered. Fires after the peer folder sync is finished.
        /// </summary>
        /// <param name="peerDetails">The peer server and other connection details. Passwords have been masked for you.</param>
        /// <param name="folderSyncProfileData">Information about the folder being synchronized.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        public virtual void OnAfterFolderSyncRunCompleteFromPeer(
            PeerServerDetails peerDetails, FolderSyncProfile folderSyncProfileData, SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Peer side triggered. Fires after the peer folder sync resulted in an error.
        /// </summary>
        /// <param name="ex">The exception.</param>
        /// <param name="peerDetails">The peer server and other connection details. Passwords have been masked for you.</param>
        /// <param name="folderSyncProfileData">Information about the folder being synchronized.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        public virtual void OnAfterFolderSyncRunErrorFromPeer(
            Exception ex, PeerServerDetails peerDetails, FolderSyncProfile folderSyncProfileData, SyncProfile syncProfileData)
        {
        }

        // BEGIN PROGRESS NOTIFICATIONS

        /// <summary>
        /// Local side triggered. Fires as the local database sync proceeds so that you can report on the progress.
        /// Synchronizing data can take a lot of time and this is a simple way for you to communicate the proceedings
        /// to client code via Web Sockets (long poll), RESTful web service or other eSync calls implemented on your box.
        /// You can use this via a RESTful service on your side of the calls and a javascript/client side control designed
        /// to display and consume this data.
        /// </summary>
        /// <param name="syncProgress">The progress of the sync per database table.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        public virtual void OnLocalDatabaseSyncProgress(DatabaseSyncProgress syncProgress, SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Local side triggered. Fires as the local file sync proceeds so that you can report on the progress.
        /// Synchronizing data can take a lot of time and this is a simple way for you to communicate the proceedings
        /// to client code via Web Sockets (long poll), RESTful web service or other eSync calls implemented on your box.
        /// You can use this via a RESTful service on your side of the calls and a javascript/client side control designed
        /// to display and consume this data.
        /// </summary>
        /// <param name="syncProgress">The progress of the sync per file.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        public virtual void OnLocalFileSyncProgress(FileSyncProgress syncProgress, SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Peer side triggered. Fires as the peer database sync proceeds so that you can report on the progress.
        /// Synchronizing data can take a lot of time and this is a simple way for you to communicate the proceedings
        /// to client code via Web Sockets (long poll), RESTful web service or other eSync calls implemented on your box.
        /// You can use this via a RESTful service on your side of the calls and a javascript/client side control designed
        /// to display and consume this data.
        /// </summary>
        /// <param name="syncProgress">The progress of the sync per database table.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        public virtual void OnPeerDatabaseSyncProgress(DatabaseSyncProgress syncProgress, SyncProfile syncProfileData)
        {
        }

        /// <summary>
        /// Peer side triggered. Fires as the peer file sync proceeds so that you can report on the progress.
        /// Synchronizing data can take a lot of time and this is a simple way for you to communicate the proceedings
        /// to client code via Web Sockets (long poll), RESTful web service or other eSync calls implemented on your box.
        /// You can use this via a RESTful service on your side of the calls and a javascript/client side control designed
        /// to display and consume this data.
        /// </summary>
        /// <param name="syncProgress">The progress of the sync per file.</param>
        /// <param name="syncProfileData">The sync profile data that caused the synchronization to run on the peer side.</param>
        public virtual void OnPeerFileSyncProgress(FileSyncProgress syncProgress, SyncProfile syncProfileData)
        {
        }
    }

    [Serializable]
    [System.Runtime.Serialization.DataContract]
    public class SyncCommandEventArgs
    {
        /// <summary>
        /// Creates the cancel holder so handlers can set Cancel without a null check.
        /// Deserialization through DataContract does not run this constructor, so the member then
        /// comes only from the serialized data.
        /// </summary>
        public SyncCommandEventArgs()
        {
            SyncCancellationArgs = new System.ComponentModel.CancelEventArgs();
            SyncCancellationArgs.Cancel = false;
        }

        /// This parameter has <code>StrategyTypeRequestingCancellation</code>, the type that is trying to cancel.
        [System.Runtime.Serialization.DataMember]
        public Type StrategyTypeRequestingCancellation { get; set; }

        /// This parameter has <code>SyncCancellationArgs</code>, a <see cref="System.ComponentModel.CancelEventArgs"/> that indicates
        /// whether the notification to the peer should be cancelled. Set this in your delegate to cancel the sync process before the call is sent. You should 
        /// also use the <code>CancellationReason</code> parameter to indicate why you're cancelling the process.
        [System.Runtime.Serialization.DataMember]
        public System.ComponentModel.CancelEventArgs SyncCancellationArgs { get; set; }
    }
}
