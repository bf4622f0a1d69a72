namespace Jallavik.Cms.Sync.Client.SiteCommunicationService
{
	/// <summary>
	/// The client channel of the ISiteCommunication contract, as the service reference generator
	/// writes it beside the contract (the generated files lacked it).
	/// </summary>
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	public interface ISiteCommunicationChannel : ISiteCommunication, global::System.ServiceModel.IClientChannel
	{
	}
}
