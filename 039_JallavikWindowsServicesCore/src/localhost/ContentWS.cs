#pragma warning disable 1591

namespace Jallavik.WindowsServices.Core.localhost {
    using System.Web.Services;
    using System.Diagnostics;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using System.ComponentModel;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ContentWSSoap", Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Result))]
    public partial class ContentWS : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private System.Threading.SendOrPostCallback SendNotificationOperationCompleted;
        
        private System.Threading.SendOrPostCallback CollectionOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetCollectionOperationCompleted;
        
        private System.Threading.SendOrPostCallback ContentBlockOperationCompleted;
        
        private System.Threading.SendOrPostCallback ContentBlockExOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetContentBlockOperationCompleted;
        
        private System.Threading.SendOrPostCallback ListSummaryOperationCompleted;
        
        private System.Threading.SendOrPostCallback ShowRandomSummaryOperationCompleted;
        
        private System.Threading.SendOrPostCallback ShowRandomContentOperationCompleted;
        
        private System.Threading.SendOrPostCallback SingleSummaryOperationCompleted;
        
        private System.Threading.SendOrPostCallback MetaDataOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddTranslatedContentOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddContentOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddXMLContentWithTemplateOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddTranslatedXMLContentOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetListSummaryOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetListSummaryWithHTMLOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetSingleSummaryOperationCompleted;
        
        private System.Threading.SendOrPostCallback SearchDisplayOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetSearchDisplayOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetFormBlockOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetEventsByCalendarOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmCalendarOperationCompleted;
        
        private System.Threading.SendOrPostCallback GenerateHTMLMenuOperationCompleted;
        
        private System.Threading.SendOrPostCallback DropHTMLMenuOperationCompleted;
        
        private System.Threading.SendOrPostCallback DoScheduledContentOperationCompleted;
        
        private System.Threading.SendOrPostCallback DoRunJobOperationCompleted;
        
        private System.Threading.SendOrPostCallback IndexContentOperationCompleted;
        
        private System.Threading.SendOrPostCallback DoEndDateActionOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmGetContentBlockOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmContentBlockExOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmFormBlockOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmListSummaryOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmSingleSummaryOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmListSummaryXMLOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmListSummaryXMLWithHtmlOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmMetadataOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmCollectionXMLOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmCollectionOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmShowRandomContentOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmShowRandomSummaryOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmRssCollectionOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmRssSummaryOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmEvtCalendarOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmSearchOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmSearchDisplayOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmSearchDisplayXMLOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmIndexSearchDisplayOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmIndexSearchOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmLoginOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmLanguageSelectOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmGetMenuXMLOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmDHTML_GenerateNextGenMenuOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmDHTML_DropNextGenMenuOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmBusinessRulesByIDOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmBusinessRulesByIdentifierOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmTrackVisitOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmContentRatingDialogOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmContentRatingResultOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmGetFolderBreadcrumbOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmMetadataListOperationCompleted;
        
        private System.Threading.SendOrPostCallback ecmRssAggregatorOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetGUIDOperationCompleted;
        
        private bool useDefaultCredentialsSetExplicitly;
        
        public ContentWS() {
            this.Url = global::Jallavik.WindowsServices.Core.Properties.Settings.Default.Jallavik_ASM_JallavikServices_localhost_ContentWS;
            if ((this.IsLocalFileSystemWebService(this.Url) == true)) {
                this.UseDefaultCredentials = true;
                this.useDefaultCredentialsSetExplicitly = false;
            }
            else {
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        public new string Url {
            get {
                return base.Url;
            }
            set {
                if ((((this.IsLocalFileSystemWebService(base.Url) == true) 
                            && (this.useDefaultCredentialsSetExplicitly == false)) 
                            && (this.IsLocalFileSystemWebService(value) == false))) {
                    base.UseDefaultCredentials = false;
                }
                base.Url = value;
            }
        }
        
        public new bool UseDefaultCredentials {
            get {
                return base.UseDefaultCredentials;
            }
            set {
                base.UseDefaultCredentials = value;
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        public event SendNotificationCompletedEventHandler SendNotificationCompleted;
        
        public event CollectionCompletedEventHandler CollectionCompleted;
        
        public event GetCollectionCompletedEventHandler GetCollectionCompleted;
        
        public event ContentBlockCompletedEventHandler ContentBlockCompleted;
        
        public event ContentBlockExCompletedEventHandler ContentBlockExCompleted;
        
        public event GetContentBlockCompletedEventHandler GetContentBlockCompleted;
        
        public event ListSummaryCompletedEventHandler ListSummaryCompleted;
        
        public event ShowRandomSummaryCompletedEventHandler ShowRandomSummaryCompleted;
        
        public event ShowRandomContentCompletedEventHandler ShowRandomContentCompleted;
        
        public event SingleSummaryCompletedEventHandler SingleSummaryCompleted;
        
        public event MetaDataCompletedEventHandler MetaDataCompleted;
        
        public event AddTranslatedContentCompletedEventHandler AddTranslatedContentCompleted;
        
        public event AddContentCompletedEventHandler AddContentCompleted;
        
        public event AddXMLContentWithTemplateCompletedEventHandler AddXMLContentWithTemplateCompleted;
        
        public event AddTranslatedXMLContentCompletedEventHandler AddTranslatedXMLContentCompleted;
        
        public event GetListSummaryCompletedEventHandler GetListSummaryCompleted;
        
        public event GetListSummaryWithHTMLCompletedEventHandler GetListSummaryWithHTMLCompleted;
        
        public event GetSingleSummaryCompletedEventHandler GetSingleSummaryCompleted;
        
        public event SearchDisplayCompletedEventHandler SearchDisplayCompleted;
        
        public event GetSearchDisplayCompletedEventHandler GetSearchDisplayCompleted;
    }
}

#pragma warning restore 1591
