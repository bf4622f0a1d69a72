namespace Jallavik.Sync.Communication.SyncScheduleServiceReference {
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://jallavik.com/scheduleservice", ConfigurationName="SyncScheduleServiceReference.IScheduleService")]
    public interface IScheduleService {
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/scheduleservice/IScheduleService/ScheduleSync", ReplyAction="http://jallavik.com/scheduleservice/IScheduleService/ScheduleSyncResponse")]
        void ScheduleSync(long scheduleId, string connectionString);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/scheduleservice/IScheduleService/ScheduleAllSync", ReplyAction="http://jallavik.com/scheduleservice/IScheduleService/ScheduleAllSyncResponse")]
        void ScheduleAllSync(string dataconfigStr);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/scheduleservice/IScheduleService/DeleteScheduleSync", ReplyAction="http://jallavik.com/scheduleservice/IScheduleService/DeleteScheduleSyncResponse")]
        void DeleteScheduleSync(long scheduleId, string connectionString);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/scheduleservice/IScheduleService/RefreshContentSchedules", ReplyAction="http://jallavik.com/scheduleservice/IScheduleService/RefreshContentSchedulesResponse")]
        void RefreshContentSchedules();
    }
}
