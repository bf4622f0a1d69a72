namespace Jallavik.Sync.Communication.SyncLoadBalanceServiceReference
{
	/// <summary>
	/// The client channel of the SyncLoadBalance contract, as the service reference generator writes it beside
	/// the contract (the generated file lacked it).
	/// </summary>
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	public interface SyncLoadBalanceChannel : SyncLoadBalance, global::System.ServiceModel.IClientChannel
	{
	}
}
