namespace Jallavik.WindowsServices.Core.localhost {
	using System.Xml.Serialization;
	using System.Web.Services.Protocols;
	using System.Web.Services;
	
	
	public partial class ContentWS : System.Web.Services.Protocols.SoapHttpClientProtocol {
		
#if EXPLICIT_EVENT_ACCESSORS // the field-like events of ContentWS.Messages.cs stand in their place: the raising code (ContentWS.SummariesAndAdd.cs, .JobsAndEcmBlocks.cs, .EcmSearchAndMenus.cs) names the events
		/// <summary>
		/// Each event adds and removes handlers on its own separate member. Keep both accessors of
		/// a pair on the same name; if two events shared one, completions would reach the other
		/// event's subscribers.
		/// </summary>
		public event GetFormBlockCompletedEventHandler GetFormBlockCompleted {
			// Adding the same handler twice subscribes it twice, so it runs twice per completion.
			// Adding null leaves the handler list unchanged.
			add { GetFormBlockCompletedEvent += value; }
			// Removing takes off only the last matching subscription. Removing a handler that was
			// never added does nothing and does not throw.
			remove { GetFormBlockCompletedEvent -= value; }
		}
		
		public event GetEventsByCalendarCompletedEventHandler GetEventsByCalendarCompleted {
			add { GetEventsByCalendarCompletedEvent += value; }
			remove { GetEventsByCalendarCompletedEvent -= value; }
		}
		
		public event ecmCalendarCompletedEventHandler ecmCalendarCompleted {
			add { ecmCalendarCompletedEvent += value; }
			remove { ecmCalendarCompletedEvent -= value; }
		}
		
		public event GenerateHTMLMenuCompletedEventHandler GenerateHTMLMenuCompleted {
			add { GenerateHTMLMenuCompletedEvent += value; }
			remove { GenerateHTMLMenuCompletedEvent -= value; }
		}
		
		public event DropHTMLMenuCompletedEventHandler DropHTMLMenuCompleted {
			add { DropHTMLMenuCompletedEvent += value; }
			remove { DropHTMLMenuCompletedEvent -= value; }
		}
		
		/// <summary>
		/// The job and indexing events follow the same pattern. A handler that is never removed
		/// stays referenced by this client for as long as the client lives.
		/// </summary>
		public event DoScheduledContentCompletedEventHandler DoScheduledContentCompleted {
			add { DoScheduledContentCompletedEvent += value; }
			remove { DoScheduledContentCompletedEvent -= value; }
		}
		
		public event DoRunJobCompletedEventHandler DoRunJobCompleted {
			add { DoRunJobCompletedEvent += value; }
			remove { DoRunJobCompletedEvent -= value; }
		}
		
		public event IndexContentCompletedEventHandler IndexContentCompleted {
			add { IndexContentCompletedEvent += value; }
			remove { IndexContentCompletedEvent -= value; }
		}
		
		public event DoEndDateActionCompletedEventHandler DoEndDateActionCompleted {
			add { DoEndDateActionCompletedEvent += value; }
			remove { DoEndDateActionCompletedEvent -= value; }
		}
		
		public event ecmGetContentBlockCompletedEventHandler ecmGetContentBlockCompleted {
			add { ecmGetContentBlockCompletedEvent += value; }
			remove { ecmGetContentBlockCompletedEvent -= value; }
		}
		
		public event ecmContentBlockExCompletedEventHandler ecmContentBlockExCompleted {
			add { ecmContentBlockExCompletedEvent += value; }
			remove { ecmContentBlockExCompletedEvent -= value; }
		}
		
		public event ecmFormBlockCompletedEventHandler ecmFormBlockCompleted {
			add { ecmFormBlockCompletedEvent += value; }
			remove { ecmFormBlockCompletedEvent -= value; }
		}
		
		public event ecmListSummaryCompletedEventHandler ecmListSummaryCompleted {
			add { ecmListSummaryCompletedEvent += value; }
			remove { ecmListSummaryCompletedEvent -= value; }
		}
		
		public event ecmSingleSummaryCompletedEventHandler ecmSingleSummaryCompleted {
			add { ecmSingleSummaryCompletedEvent += value; }
			remove { ecmSingleSummaryCompletedEvent -= value; }
		}
		
		public event ecmListSummaryXMLCompletedEventHandler ecmListSummaryXMLCompleted {
			add { ecmListSummaryXMLCompletedEvent += value; }
			remove { ecmListSummaryXMLCompletedEvent -= value; }
		}
		
		public event ecmListSummaryXMLWithHtmlCompletedEventHandler ecmListSummaryXMLWithHtmlCompleted {
			add { ecmListSummaryXMLWithHtmlCompletedEvent += value; }
			remove { ecmListSummaryXMLWithHtmlCompletedEvent -= value; }
		}
		
		public event ecmMetadataCompletedEventHandler ecmMetadataCompleted {
			add { ecmMetadataCompletedEvent += value; }
			remove { ecmMetadataCompletedEvent -= value; }
		}
		
		public event ecmCollectionXMLCompletedEventHandler ecmCollectionXMLCompleted {
			add { ecmCollectionXMLCompletedEvent += value; }
			remove { ecmCollectionXMLCompletedEvent -= value; }
		}
		
		public event ecmCollectionCompletedEventHandler ecmCollectionCompleted {
			add { ecmCollectionCompletedEvent += value; }
			remove { ecmCollectionCompletedEvent -= value; }
		}
		
		public event ecmShowRandomContentCompletedEventHandler ecmShowRandomContentCompleted {
			add { ecmShowRandomContentCompletedEvent += value; }
			remove { ecmShowRandomContentCompletedEvent -= value; }
		}
		
		public event ecmShowRandomSummaryCompletedEventHandler ecmShowRandomSummaryCompleted {
			add { ecmShowRandomSummaryCompletedEvent += value; }
			remove { ecmShowRandomSummaryCompletedEvent -= value; }
		}
		
		public event ecmRssCollectionCompletedEventHandler ecmRssCollectionCompleted {
			add { ecmRssCollectionCompletedEvent += value; }
			remove { ecmRssCollectionCompletedEvent -= value; }
		}
		
		public event ecmRssSummaryCompletedEventHandler ecmRssSummaryCompleted {
			add { ecmRssSummaryCompletedEvent += value; }
			remove { ecmRssSummaryCompletedEvent -= value; }
		}
		
		public event ecmEvtCalendarCompletedEventHandler ecmEvtCalendarCompleted {
			add { ecmEvtCalendarCompletedEvent += value; }
			remove { ecmEvtCalendarCompletedEvent -= value; }
		}
		
		public event ecmSearchCompletedEventHandler ecmSearchCompleted {
			add { ecmSearchCompletedEvent += value; }
			remove { ecmSearchCompletedEvent -= value; }
		}
		
		public event ecmSearchDisplayCompletedEventHandler ecmSearchDisplayCompleted {
			add { ecmSearchDisplayCompletedEvent += value; }
			remove { ecmSearchDisplayCompletedEvent -= value; }
		}
		
		public event ecmSearchDisplayXMLCompletedEventHandler ecmSearchDisplayXMLCompleted {
			add { ecmSearchDisplayXMLCompletedEvent += value; }
			remove { ecmSearchDisplayXMLCompletedEvent -= value; }
		}
		
		public event ecmIndexSearchDisplayCompletedEventHandler ecmIndexSearchDisplayCompleted {
			add { ecmIndexSearchDisplayCompletedEvent += value; }
			remove { ecmIndexSearchDisplayCompletedEvent -= value; }
		}
#endif
	}
}
