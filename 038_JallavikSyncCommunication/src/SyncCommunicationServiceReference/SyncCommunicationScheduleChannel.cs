namespace Jallavik.Sync.Communication.SyncCommunicationServiceReference
{
	/// <summary>
	/// The client channel of the SyncCommunicationSchedule contract, as the service reference
	/// generator writes it beside the contract (the generated file lacked it).
	/// </summary>
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	public interface SyncCommunicationScheduleChannel : SyncCommunicationSchedule, global::System.ServiceModel.IClientChannel
	{
	}
}
