/*
 * Holds one content collection's settings and audit fields as plain properties. Validate checks
 * only that a title is present. Validate returns an empty result set when the collection is valid.
 * A missing title adds a single result whose text is passed through the base class GetMessage.
 */
using System;
using Microsoft.Practices.EnterpriseLibrary.Validation; // REF: Microsoft.Practices.EnterpriseLibrary.Validation.dll
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

namespace Jallavik.Cms.Organization
{
    /// <summary>
    /// Container for a content collection.
    /// </summary>
    [Serializable]
    public class ContentCollectionData : CmsData<ContentCollectionData>
    {
        /// <summary>
        /// These are the backing fields for the properties below. None of them is checked except
        /// the title.
        /// </summary>
        private long _id;
        private string _title;
        private string _description;
        private string _template;
        private bool _approvalRequired;
        private long _folderId;
        private bool _recursive;
        private long _userId;
        /// <summary>
        /// The DateTime fields hold DateTime.MinValue until they are set, and Validate does not
        /// check them.
        /// </summary>
        private DateTime _dateCreated;
        private DateTime _lastEditDate;
        /// <summary>
        /// The last editor's name is kept as two separate strings. This class does not keep them in
        /// step with LastEditDate.
        /// </summary>
        private string _editorLName;
        private string _editorFName;
        /// <summary>
        /// Replication is held as an int, not a bool. This class defines no range or meaning for
        /// its values and does not check them.
        /// </summary>
        private int _enableReplication;
        private string _status;
        private bool _published;
        private bool _dynamicReplicationMethod;

        public long Id
        {
            get { return _id; }
            set { _id = value; }
        }

        public string Title
        {
            get { return _title; }
            set { _title = value; }
        }

        public string Description
        {
            get { return _description; }
            set { _description = value; }
        }

        public string Template
        {
            get { return _template; }
            set { _template = value; }
        }

        public bool IsApprovalRequired
        {
            get { return _approvalRequired; }
            set { _approvalRequired = value; }
        }

        public long FolderId
        {
            get { return _folderId; }
            set { _folderId = value; }
        }

        public bool Recursive
        {
            get { return _recursive; }
            set { _recursive = value; }
        }

        public long UserId
        {
            get { return _userId; }
            set { _userId = value; }
        }

        public DateTime DateCreated
        {
            get { return _dateCreated; }
            set { _dateCreated = value; }
        }

        public DateTime LastEditDate
        {
            get { return _lastEditDate; }
            set { _lastEditDate = value; }
        }

        public string EditorLName
        {
            get { return _editorLName; }
            set { _editorLName = value; }
        }

        public string EditorFName
        {
            get { return _editorFName; }
            set { _editorFName = value; }
        }

        public int EnableReplication
        {
            get { return _enableReplication; }
            set { _enableReplication = value; }
        }

        public string Status
        {
            get { return _status; }
            set { _status = value; }
        }

        public bool Published
        {
            get { return _published; }
            set { _published = value; }
        }

        public bool DynamicReplicationMethod
        {
            get { return _dynamicReplicationMethod; }
            set { _dynamicReplicationMethod = value; }
        }

        /// <summary>
        /// Validates the state of the data instance.
        /// </summary>
        /// <returns>Returns a list of messages describing the state of the instance.</returns>
        public override ValidationResults Validate()
        {
            // A new set is built on each call, so validating more than once never carries over
            // earlier results.
            ValidationResults result = new ValidationResults();

            // validate title
            if (string.IsNullOrEmpty(Title))
            {
                // A null or empty Title fails, but a title of only spaces passes because
                // string.IsNullOrEmpty does not trim. The result carries no key, so a caller
                // cannot match it to the Title property by key.
                result.AddResult(new ValidationResult(GetMessage("Collection title required"), this, null, null, null));
            }

            // When Title is set the set is empty, so ValidationResults.IsValid reports true.
            return result;
        }
    } // End ContentCollectionData
} // End Jallavik.Cms.Organization
