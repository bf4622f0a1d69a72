namespace Jallavik.Sync.Communication.SyncSearchServiceReference
{
	/// <summary>
	/// The client channel of the ISearchService contract, as the service reference generator writes it beside
	/// the contract (the generated file lacked it).
	/// </summary>
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	public interface ISearchServiceChannel : ISearchService, global::System.ServiceModel.IClientChannel
	{
	}
}
