/*
 * Client-side WCF proxy for a file sync service that moves file contents as streams. Each message
 * contract wraps a single body member: one carries a path string and the other a Stream. For each
 * operation, the client's explicit interface method hands a whole contract to the channel. The
 * public overloads build that contract, call through the interface and unwrap the one field of the
 * reply. Downloads send a path and get a stream back; uploads send a stream and get a path string
 * back.
 */
namespace Jallavik.FileSync.Common.FileHelperServiceReference
{



	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	[global::System.Diagnostics.DebuggerStepThroughAttribute()]
	[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
	[global::System.ServiceModel.MessageContractAttribute(WrapperName="FileSyncServiceDownloadRequest", WrapperNamespace="http://jallavik.example/filehelpersyncservice", IsWrapped=true)]
	public partial class FileSyncServiceDownloadRequest {
		
		/// <summary>
		/// Order=0 places this member first in the wrapped body, which is its only member.
		/// </summary>
		[global::System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://jallavik.example/filehelpersyncservice", Order=0)]
		public string path;
		
		public FileSyncServiceDownloadRequest() {
		}
		
		/// <summary>
		/// Used when the request is built in one step; DownloadStream instead sets the field on an
		/// instance made with the empty constructor.
		/// </summary>
		public FileSyncServiceDownloadRequest(string path) {
			this.path = path;
		}
	}

	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	[global::System.Diagnostics.DebuggerStepThroughAttribute()]
	[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
	[global::System.ServiceModel.MessageContractAttribute(WrapperName="FileSyncServiceDownloadInfo", WrapperNamespace="http://jallavik.example/filehelpersyncservice", IsWrapped=true)]
	public partial class FileSyncServiceDownloadInfo {
		
		/// <summary>
		/// As the only body member, the stream is the whole message body, so it has to be read from
		/// the reply before the reply is discarded.
		/// </summary>
		[global::System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://jallavik.example/filehelpersyncservice", Order=0)]
		public System.IO.Stream FileByteStream;
		
		public FileSyncServiceDownloadInfo() {
		}
		
		public FileSyncServiceDownloadInfo(System.IO.Stream FileByteStream) {
			this.FileByteStream = FileByteStream;
		}
	}

	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	[global::System.Diagnostics.DebuggerStepThroughAttribute()]
	public partial class FileHelperSyncServiceClient : global::System.ServiceModel.ClientBase<IFileHelperSyncService>, IFileHelperSyncService {
		
        /// <summary>
        /// Initializes a new instance of the FileHelperSyncServiceClient class.
        /// </summary>
        public FileHelperSyncServiceClient() {
        }
		
        /// <summary>
        /// Initializes a new instance of the FileHelperSyncServiceClient class. 
        /// The name parameter is the name of the endpoint from application 
        /// configuration.
        /// </summary>
		public FileHelperSyncServiceClient (string endpointConfigurationName) : 
				base(endpointConfigurationName) {
		}
		
        /// <summary>
        /// Initializes a new instance of the FileHelperSyncServiceClient class.
        /// </summary>
		public FileHelperSyncServiceClient (string endpointConfigurationName, string remoteAddress) : 
				base(endpointConfigurationName, remoteAddress) {
		}
		
        /// <summary>
        /// Initializes a new instance of the FileHelperSyncServiceClient class.
        /// </summary>
		public FileHelperSyncServiceClient (string endpointConfigurationName, global::System.ServiceModel.EndpointAddress remoteAddress) : 
				base(endpointConfigurationName, remoteAddress) {
		}
		
        /// <summary>
        /// Initializes a new instance of the FileHelperSyncServiceClient class.
        /// </summary>
		public FileHelperSyncServiceClient (global::System.ServiceModel.Channels.Binding binding, global::System.ServiceModel.EndpointAddress remoteAddress) : 
				base(binding, remoteAddress) {
		}
		
		/// <summary>
		/// Hidden from editors so that callers use the string-based overload; this form sends the
		/// contract object unchanged through the channel.
		/// </summary>
		[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		FileSyncServiceDownloadInfo IFileHelperSyncService.DownloadStream(FileSyncServiceDownloadRequest request) {
			return base.Channel.DownloadStream(request);
		}
		
		/// <summary>
		/// Returns the remote stream itself rather than a copy, so the caller reads it and disposes
		/// it.
		/// </summary>
		public System.IO.Stream DownloadStream(string path) {
			FileSyncServiceDownloadRequest inValue = new FileSyncServiceDownloadRequest();
			inValue.path = path;
			// Casting to the interface routes the call through the explicit implementation above
			// instead of recursing into this overload.
			FileSyncServiceDownloadInfo retVal = ((IFileHelperSyncService)(this)).DownloadStream(inValue);
			return retVal.FileByteStream;
		}
		
		[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		FileSyncServiceDownloadRequest IFileHelperSyncService.UploadStream(FileSyncServiceDownloadInfo request) {
			return base.Channel.UploadStream(request);
		}
		
		/// <summary>
		/// The upload reuses the stream-carrying contract as its request, and the path-carrying
		/// contract comes back as the reply.
		/// </summary>
		public string UploadStream(System.IO.Stream FileByteStream) {
			FileSyncServiceDownloadInfo inValue = new FileSyncServiceDownloadInfo();
			inValue.FileByteStream = FileByteStream;
			FileSyncServiceDownloadRequest retVal = ((IFileHelperSyncService)(this)).UploadStream(inValue);
			// Only the reply's path string reaches the caller; the reply object is then dropped.
			return retVal.path;
		}
	}
}
