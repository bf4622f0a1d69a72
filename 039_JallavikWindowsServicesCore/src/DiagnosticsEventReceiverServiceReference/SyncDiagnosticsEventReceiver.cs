namespace Jallavik.WindowsServices.Core.DiagnosticsEventReceiverServiceReference {
    using System.CodeDom.Compiler;
    using System;


    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://jallavik.example/syncdiagnosticseventreceiver", ConfigurationName="DiagnosticsEventReceiverServiceReference.SyncDiagnosticsEventReceiver")]
    public interface SyncDiagnosticsEventReceiver {

        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://jallavik.example/syncdiagnosticseventreceiver/SyncDiagnosticsEventReceiver/PushE" +
            "ventDetails")]
        void PushEventDetails(Jallavik.FileSync.Common.DiagnosticsDetail[] details);
    }
}
