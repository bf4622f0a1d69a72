namespace Jallavik.Sync.SyncServices.localhost {
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="SendNotification", WrapperNamespace="http://www.jallavik.com/cms/WebService/ContentWS", IsWrapped=true)]
    public class SendNotificationRequest
    {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS", Order=0)]
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true)]
        public PdfStatusInfo data;

        public SendNotificationRequest()
        {
        }
        
        public SendNotificationRequest(PdfStatusInfo data)
        {
            this.data = data;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="SendNotificationResponse", WrapperNamespace="http://www.jallavik.com/cms/WebService/ContentWS", IsWrapped=true)]
    public class SendNotificationResponse
    {
        public SendNotificationResponse()
        {
        }
    }
}
