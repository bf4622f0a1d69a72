/*
 * Base class that relays progress messages to subscribers of ProgressChanged. Handlers are stored
 * in an EventHandlerList under one static key. The Raise methods format text with string.Format
 * and pass it through OnProgressChanged, and command_ProgressChanged lets a subclass forward
 * another command's progress events unchanged.
 */
using System;

namespace Jallavik.Cloud.Azure
{
	public abstract class HandleProgressChangeEvent
	{
		protected static readonly object EventProgressChanged = new object();
		protected System.ComponentModel.EventHandlerList Events = new System.ComponentModel.EventHandlerList();

		public void RaiseFormatedMessage( string operationMessage, params object[] args )
		{
			// This overload reports under Category.Normal with empty operation and tracking ids. A
			// format string whose placeholders exceed the supplied args makes string.Format throw.
			this.OnProgressChanged( new CloudCommandProgressEventArgs( FormateMessage( operationMessage, args ), Category.Normal, "", "" ) );
		}
		
		public void RaiseFormatedMessage( string operationMessage, Category operationCategory, string svcOperationId, string svcTrackingId, params object[] args )
		{
			this.OnProgressChanged( new CloudCommandProgressEventArgs( FormateMessage( operationMessage, args ), operationCategory, svcOperationId, svcTrackingId ) );
		}
		
		public string FormateMessage( string formatter, params object[] args )
		{
			return string.Format( formatter, args );
		}

		protected void command_ProgressChanged( object sender, CloudCommandProgressEventArgs e )
		{
			OnProgressChanged( e );
		}

		/// <summary>
		/// A command has generated a progress change for us to pass along.
		/// </summary>
		protected virtual void OnProgressChanged( CloudCommandProgressEventArgs e )
		{
			// The indexer yields the combined delegate of every handler added under the key, or
			// null when there are none, so one call reaches all subscribers.
			var handler = (EventHandler<CloudCommandProgressEventArgs>)Events[EventProgressChanged];

			if ( null != handler )
			{
				handler( this, e );
			}
		}

		/// <summary>
		/// Event triggered when a command reports a change in progress.
		/// </summary>
		public event EventHandler<CloudCommandProgressEventArgs> ProgressChanged
		{
			add { Events.AddHandler( EventProgressChanged, value ); }
			remove { Events.RemoveHandler( EventProgressChanged, value ); }
		}

		protected bool AnyEventSubscribers( object eventObject )
		{
			Delegate eventInformation = Events[eventObject];

			return !( null == eventInformation);
		}
	}
}
