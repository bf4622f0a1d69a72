namespace Jallavik.FileSync.Common
{
    using System;
    using System.Collections.Generic;
    [Serializable]
    public class VisualizedItem
    {
        public VisualizedItem()
        {
            // Stamped at construction so the queue viewer can sort rows by creation time without
            // the caller setting it.
            this.CreatedTime = DateTime.UtcNow;
            // Both lists start empty rather than null, so callers can add rows straight away.
            this.Criteria = new List<string>();
            this.DisplayTextRows = new List<string>();
        }

        /// <summary>
        /// Free-form string text which developer assigns that can be any text which is then shown as the 
        /// record row text in loadbalancing queueviewer
        /// </summary>
        public string DisplayText { get; set; }
        
        /// <summary>
        /// Rows of text to display.
        /// Developer can use this to pass on either special formatted text which is then broken into
        /// a table for more readability.
        /// </summary>
        public List<string> DisplayTextRows { get; set; }

        /// <summary>
        /// Essentially a category identifier to help group rows by that category in the queue viewer.
        /// 
        /// Queue viewer also uses these categories to help those items to have a context when developer
        /// right clicks that row in queu viewer to get a menu option where what to do with that row depends
        /// on that category.
        /// </summary>
        public Nullable<VisualizedItemType> ItemType { get; set; }
        
        /// <summary>
        /// Essentially a sub category identifier to help group rows by that sub category in the queue viewer.
        /// </summary>
        public Nullable<VisualizedItemSubType> ItemSubType { get; set; }

        /// <summary>
        /// Date time that the row created in utc time.
        /// Queue viewer uses this to sort records by time of when it was created
        /// </summary>
        public Nullable<System.DateTime> CreatedTime { get; set; }

        /// <summary>
        /// Has no DataMember and the class has no DataContract, so it only travels through binary
        /// serialization marked by Serializable.
        /// </summary>
        public List<string> Criteria { get; set; }

        // this is not used, but leaving it in so one can learn about it.
        // it is basically to let developer know how many rows entire collection has
        // so one can get idea about percentage of something or something
        public int RealTotal { get; set; }

        // this is not used, but leaving it in so one can learn about it.
        // one can use this to do something special with special value to send back to queue viewer
        public string HeaderValue { get; set; }

        /// <summary>
        /// Returns a clone copy of this instance
        /// </summary>
        /// <returns></returns>
        public VisualizedItem Clone()
        {         
            // MemberwiseClone is shallow, so the clone shares the same Criteria and
            // DisplayTextRows lists; adding to one clone's list shows up in the other.
            return this.MemberwiseClone() as VisualizedItem;
        }
    }
}
