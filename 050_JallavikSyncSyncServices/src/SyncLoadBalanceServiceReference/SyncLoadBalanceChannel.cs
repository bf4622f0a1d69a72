namespace Jallavik.Sync.SyncServices.SyncLoadBalanceServiceReference {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public interface SyncLoadBalanceChannel : Jallavik.Sync.SyncServices.SyncLoadBalanceServiceReference.SyncLoadBalance, System.ServiceModel.IClientChannel {
    }
}
