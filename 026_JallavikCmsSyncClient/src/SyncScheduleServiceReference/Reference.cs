namespace Jallavik.Cms.Sync.Client.SyncScheduleServiceReference {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public interface ScheduleServiceChannel : Jallavik.Cms.Sync.Client.SyncScheduleServiceReference.IScheduleService, System.ServiceModel.IClientChannel {
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class ScheduleServiceClient : System.ServiceModel.ClientBase<Jallavik.Cms.Sync.Client.SyncScheduleServiceReference.IScheduleService>, Jallavik.Cms.Sync.Client.SyncScheduleServiceReference.IScheduleService {
        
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
        
        public void ScheduleDeployment(long scheduleId, string connectionString) {
            base.Channel.ScheduleDeployment(scheduleId, connectionString);
        }
    }
}
