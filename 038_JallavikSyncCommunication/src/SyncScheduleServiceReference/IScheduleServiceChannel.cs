namespace Jallavik.Sync.Communication.SyncScheduleServiceReference
{
	/// <summary>
	/// The client channel of the IScheduleService contract, as the service reference generator writes it beside
	/// the contract (the generated file lacked it).
	/// </summary>
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	public interface IScheduleServiceChannel : IScheduleService, global::System.ServiceModel.IClientChannel
	{
	}
}
