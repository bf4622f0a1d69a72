namespace Jallavik.FileSync.Common.FileHelperServiceReference
{
	/// <summary>
	/// The client channel of the file helper sync service. The service reference's own copies of
	/// the contract's message classes are left out (Reference.cs): the channel carries the
	/// contract's classes of Jallavik.FileSync.Common, the one set the service and its clients share.
	/// </summary>
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	public interface IFileHelperSyncServiceChannel : global::Jallavik.FileSync.Common.IFileHelperSyncService, global::System.ServiceModel.IClientChannel
	{
	}
}
