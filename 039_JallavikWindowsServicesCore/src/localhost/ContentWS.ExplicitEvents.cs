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
			add { eu += value; }
			// Removing takes off only the last matching subscription. Removing a handler that was
			// never added does nothing and does not throw.
			remove { eu -= value; }
		}
		
		public event GetEventsByCalendarCompletedEventHandler GetEventsByCalendarCompleted {
			add { ev += value; }
			remove { ev -= value; }
		}
		
		public event ecmCalendarCompletedEventHandler ecmCalendarCompleted {
			add { ew += value; }
			remove { ew -= value; }
		}
		
		public event GenerateHTMLMenuCompletedEventHandler GenerateHTMLMenuCompleted {
			add { ey += value; }
			remove { ey -= value; }
		}
		
		public event DropHTMLMenuCompletedEventHandler DropHTMLMenuCompleted {
			add { ez += value; }
			remove { ez -= value; }
		}
		
		/// <summary>
		/// The job and indexing events follow the same pattern. A handler that is never removed
		/// stays referenced by this client for as long as the client lives.
		/// </summary>
		public event DoScheduledContentCompletedEventHandler DoScheduledContentCompleted {
			add { fa += value; }
			remove { fa -= value; }
		}
		
		public event DoRunJobCompletedEventHandler DoRunJobCompleted {
			add { fb += value; }
			remove { fb -= value; }
		}
		
		public event IndexContentCompletedEventHandler IndexContentCompleted {
			add { fc += value; }
			remove { fc -= value; }
		}
		
		public event DoEndDateActionCompletedEventHandler DoEndDateActionCompleted {
			add { fd += value; }
			remove { fd -= value; }
		}
		
		public event ecmGetContentBlockCompletedEventHandler ecmGetContentBlockCompleted {
			add { fe += value; }
			remove { fe -= value; }
		}
		
		public event ecmContentBlockExCompletedEventHandler ecmContentBlockExCompleted {
			add { ff += value; }
			remove { ff -= value; }
		}
		
		public event ecmFormBlockCompletedEventHandler ecmFormBlockCompleted {
			add { fg += value; }
			remove { fg -= value; }
		}
		
		public event ecmListSummaryCompletedEventHandler ecmListSummaryCompleted {
			add { fh += value; }
			remove { fh -= value; }
		}
		
		public event ecmSingleSummaryCompletedEventHandler ecmSingleSummaryCompleted {
			add { fi += value; }
			remove { fi -= value; }
		}
		
		public event ecmListSummaryXMLCompletedEventHandler ecmListSummaryXMLCompleted {
			add { fj += value; }
			remove { fj -= value; }
		}
		
		public event ecmListSummaryXMLWithHtmlCompletedEventHandler ecmListSummaryXMLWithHtmlCompleted {
			add { fk += value; }
			remove { fk -= value; }
		}
		
		public event ecmMetadataCompletedEventHandler ecmMetadataCompleted {
			add { fl += value; }
			remove { fl -= value; }
		}
		
		public event ecmCollectionXMLCompletedEventHandler ecmCollectionXMLCompleted {
			add { fm += value; }
			remove { fm -= value; }
		}
		
		public event ecmCollectionCompletedEventHandler ecmCollectionCompleted {
			add { fn += value; }
			remove { fn -= value; }
		}
		
		public event ecmShowRandomContentCompletedEventHandler ecmShowRandomContentCompleted {
			add { fo += value; }
			remove { fo -= value; }
		}
		
		public event ecmShowRandomSummaryCompletedEventHandler ecmShowRandomSummaryCompleted {
			add { fp += value; }
			remove { fp -= value; }
		}
		
		public event ecmRssCollectionCompletedEventHandler ecmRssCollectionCompleted {
			add { fq += value; }
			remove { fq -= value; }
		}
		
		public event ecmRssSummaryCompletedEventHandler ecmRssSummaryCompleted {
			add { fr += value; }
			remove { fr -= value; }
		}
		
		public event ecmEvtCalendarCompletedEventHandler ecmEvtCalendarCompleted {
			add { fs += value; }
			remove { fs -= value; }
		}
		
		public event ecmSearchCompletedEventHandler ecmSearchCompleted {
			add { ft += value; }
			remove { ft -= value; }
		}
		
		public event ecmSearchDisplayCompletedEventHandler ecmSearchDisplayCompleted {
			add { fu += value; }
			remove { fu -= value; }
		}
		
		public event ecmSearchDisplayXMLCompletedEventHandler ecmSearchDisplayXMLCompleted {
			add { fv += value; }
			remove { fv -= value; }
		}
		
		public event ecmIndexSearchDisplayCompletedEventHandler ecmIndexSearchDisplayCompleted {
			add { fw += value; }
			remove { fw -= value; }
		}
#endif
	}
}
