namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Text;

    /// <summary>
    /// DataObject to hold reference to related elements to perform JavaScript updates
    /// on various page events.
    /// </summary>
    [Browsable( false )]
    [EditorBrowsable( EditorBrowsableState.Never )]
    [Obsolete( "Experimental - Do not use in production", false )]
    public class JavaScriptGroupMetaData
    {
        //Setup char arrays to avoid creating a new array on each invocation.
        private static readonly char[] Comma = ",".ToCharArray();
        /// <summary>
        /// TrimEnd takes a char array; a shared static one avoids allocating per call.
        /// </summary>
        private static readonly char[] Space = " ".ToCharArray();

        /// <summary>
        /// IDs of controls to be targeted via JavaScript event bindings.
        /// </summary>
        public IEnumerable<string> AssociatedTargetIDs { get; set; }

        /// <summary>
        /// CSS class names of elements to be targeted via JavaScript event bindings.
        /// </summary>
        public IEnumerable<string> AssociatedTargetCssClasses { get; set; }

        /// <summary>
        /// IDs of related elements which will trigger the event.
        /// </summary>
        public IEnumerable<string> AssociatedTriggerIDs { get; set; }

        /// <summary>
        /// CSS class names of triggering elements.
        /// </summary>
        public IEnumerable<string> AssociatedTriggerCssClasses { get; set; }

        /// <summary>
        /// Event types which must be associated with various triggers.
        /// </summary>
        public IEnumerable<string> AssociatedEvents { get; set; }

        /// <summary>
        /// Gets or sets the element types being associated with the bound event.
        /// </summary>
        public IEnumerable<string> AssociatedTargetElements { get; set; }

        /// <summary>
        /// Combination of IDs and CSS class names that will be consumed as a parameter
        /// to the jQuery wrapper selector.
        /// </summary>
        public string AllTriggers { get; set; }

        /// <summary>
        /// String combination of event types that will be consumed as a parameter
        /// to the jQuery bind method.
        /// </summary>
        public string AllEvents { get; set; }

        /// <summary>
        /// Combination of IDs and CSS class names (targets) that will be consumed as
        /// parameters to the jQuery autocomplete method.
        /// </summary>
        public string AllTargets { get; set; }

        /// <summary>
        /// Constructor which initializes all collections.
        /// </summary>
        public JavaScriptGroupMetaData()
        {
            // AssociatedTargetElements is not initialised here and stays null until set.
            this.AssociatedTargetIDs = new List<string>();
            this.AssociatedTargetCssClasses = new List<string>();
            this.AssociatedTriggerIDs = new List<string>();
            this.AssociatedTriggerCssClasses = new List<string>();
            this.AssociatedEvents = new List<string>();
        }

        /// <summary>
        /// Iterates the trigger elements to transform them into valid values
        /// for the jQuery wrapper selector.
        /// </summary>
        public string GetAllTriggers()
        {
            // Builds "#id1,#id2,.cls1,.cls2" for a jQuery selector; with no IDs or classes it
            // returns an empty string.
            string allTrigger = string.Empty;
            string allCssClasses = string.Empty;

            StringBuilder targetIDs = new StringBuilder();
            StringBuilder targetClasses = new StringBuilder();

            foreach ( string id in this.AssociatedTriggerIDs )
            {
                // Null or empty entries are skipped so no bare "#" or "." ends up in the selector.
                if ( string.IsNullOrEmpty( id ) == false )
                {
                    targetIDs.Append( string.Format( "#{0},", id ) );
                }
            }

            // TrimEnd drops the trailing comma left by the last appended entry, for example
            // "#a,#b," becomes "#a,#b".
            allTrigger = string.Format( "{0}", targetIDs.ToString().TrimEnd( Comma ) );

            foreach ( string cssClass in this.AssociatedTriggerCssClasses )
            {
                if ( string.IsNullOrEmpty( cssClass ) == false )
                {
                    targetClasses.Append( string.Format( ".{0},", cssClass ) );
                }
            }

            allCssClasses = string.Format( "{0}", targetClasses.ToString().TrimEnd( Comma ) );

            // A joining comma is added only when both parts are non-empty, so the result never
            // starts or ends with a comma.
            if ( allTrigger.Length > 0 && allCssClasses.Length > 0 )
            {
                allTrigger += ",";
            }

            allTrigger += allCssClasses;

            return allTrigger;
        }

        /// <summary>
        /// Iterates the event types to combine them into a single, space-
        /// delimited string value for the jQuery bind method.
        /// </summary>
        public string GetEvents()
        {
            // Builds a space-separated list for jQuery bind, for example "click change"; empty
            // entries are skipped.
            StringBuilder eventTypes = new StringBuilder();

            foreach ( string id in this.AssociatedEvents )
            {
                if ( string.IsNullOrEmpty( id ) == false )
                {
                    eventTypes.Append( string.Format( "{0} ", id ) );
                }
            }

            // TrimEnd removes the trailing space left by the last appended event; with no events
            // the result is empty.
            return string.Format( "{0}", eventTypes.ToString().TrimEnd( Space ) );
        }

        /// <summary>
        /// Iterates the target elements to transform them into valid values
        /// for the jQuery autocomplete selector.
        /// </summary>
        public string GetAllTargets()
        {
            // Same shape as GetAllTriggers but over the target lists, for example "#x,.y".
            string allTarget = string.Empty;
            string allCssClasses = string.Empty;

            StringBuilder targetIDs = new StringBuilder();
            StringBuilder targetClasses = new StringBuilder();

            foreach ( string id in this.AssociatedTargetIDs )
            {
                if ( string.IsNullOrEmpty( id ) == false )
                {
                    targetIDs.Append( string.Format( "#{0},", id ) );
                }
            }

            allTarget = string.Format( "{0}", targetIDs.ToString().TrimEnd( Comma ) );

            foreach ( string cssClass in this.AssociatedTargetCssClasses )
            {
                if ( string.IsNullOrEmpty( cssClass ) == false )
                {
                    targetClasses.Append( string.Format( ".{0},", cssClass ) );
                }
            }

            allCssClasses = string.Format( "{0}", targetClasses.ToString().TrimEnd( Comma ) );

            // A joining comma is added only when both IDs and classes are present.
            if ( allTarget.Length > 0 && allCssClasses.Length > 0 )
            {
                allTarget += ",";
            }

            allTarget += allCssClasses;

            return allTarget;
        }
    }
}
