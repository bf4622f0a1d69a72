namespace Jallavik.Sync.Communication.SyncScheduleServiceReference {
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class ScheduleServiceClient : System.ServiceModel.ClientBase<Jallavik.Sync.Communication.SyncScheduleServiceReference.IScheduleService>, Jallavik.Sync.Communication.SyncScheduleServiceReference.IScheduleService {
        
        public ScheduleServiceClient() {
        }
        
        public ScheduleServiceClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public ScheduleServiceClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ScheduleServiceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ScheduleServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public void ScheduleSync(long scheduleId, string connectionString) {
            base.Channel.ScheduleSync(scheduleId, connectionString);
        }
        
        public void ScheduleAllSync(string dataconfigStr) {
            base.Channel.ScheduleAllSync(dataconfigStr);
        }
        
        public void DeleteScheduleSync(long scheduleId, string connectionString) {
            base.Channel.DeleteScheduleSync(scheduleId, connectionString);
        }
        
        public void RefreshContentSchedules() {
            base.Channel.RefreshContentSchedules();
        }
    }
}
