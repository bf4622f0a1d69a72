namespace Jallavik.Cms.Marketing
{
	using System;
	using Jallavik.Cms.Common;

	 /// <summary>
    /// Program event data.
    /// </summary>
   [Serializable]
	public class  ProgramEventData
    {
       
        /// <summary>
        /// The explicit zeros match the defaults. A new instance has all three ids at 0,
        /// DateCreated at DateTime.MinValue, and a null Name and Status. ContentType is a plain int
        /// with no range or enum check.
        /// </summary>
        private long _id = 0;
        private long _Programid;
        private long _ProgramEventtypeid=0;        
        private string _name;
        private string _status;
        private DateTime _datecreated;
        private int _contenttype;

        /// <summary>
        /// Gets or sets the ID
        /// </summary>
        public long Id
        {
            get { return this._id; }
            set { this._id = value; }
        }

        /// <summary>
        /// Gets or sets the Program ID
        /// </summary>
        public long ProgramID
        {
            get { return this._Programid; }
            set { this._Programid = value; }
        }
        /// <summary>
        /// Gets or sets the ProgramEvent type id 
        /// </summary>
        public long ProgramEventTypeId
        {
            get { return this._ProgramEventtypeid; }
            set { this._ProgramEventtypeid = value; }
        }

        /// <summary>
        /// Gets or sets the name 
        /// </summary>
        public string Name
        {
            get { return this._name; }
            set { this._name = value; }
        }

        /// <summary>
        /// Gets or sets the Status. 
        /// </summary>
        public string Status
        {
            get { return this._status; }
            set { this._status = value; }
        }


        /// <summary>
        /// Gets or sets the DateCreated. 
        /// </summary>
        public DateTime DateCreated
        {            
            get { return this._datecreated; }
            set { this._datecreated = value; }
        }

        /// <summary>
        /// Gets or sets the ContentType. 
        /// </summary>
        public int ContentType
        {
            get { return this._contenttype; }
            set { this._contenttype = value; }
        }
    
    }
}
