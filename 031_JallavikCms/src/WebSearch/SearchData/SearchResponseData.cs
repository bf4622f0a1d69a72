/*
 * Holds one search result: content, folder and language IDs, descriptive text such as title,
 * summary, author, tags and category, and dates, size, rank and file paths. The constructor fills
 * every field except _imagePath. On a new result, strings therefore read as empty and numbers as
 * zero or fixed defaults, while FileImage stays null until it is set.
 */
using System;

namespace Jallavik.Cms.WebSearch.SearchData
{
    public class SearchResponseData
    {
        private string _characterization;
        /// <summary>
        /// Both dates are set from DateTime.UtcNow in the constructor, so a result that is never
        /// given real dates reports its own creation time in UTC.
        /// </summary>
        private DateTime _dateCreated;
        private DateTime _dateModified;
        private long _contentID;
        private int _contentLanguage;
        private long _folderID;
        private int _contentType;
        /// <summary>
        /// Rank is a plain int starting at 0. Nothing here limits its range or ties it to the
        /// ordering settings of the request classes.
        /// </summary>
        private int _rank;
        private string _quicklink;
        private string _summary;
        private string _lastAuthor;
        private string _title;
        private long _size;
        private string _category;
        private string _imagePath;
        private string _filePath;
        private string _imageIcon;
        private string _tags;

        public string Characterization
        {
            get { return this._characterization; }
            set { this._characterization = value; }
        }
        public DateTime DateCreated
        {
            get { return this._dateCreated; }
            set { this._dateCreated = value; }
        }
        public DateTime DateModified
        {
            get { return this._dateModified; }
            set { this._dateModified = value; }
        }
        public long ContentID
        {
            get { return this._contentID; }
            set { this._contentID = value; }
        }
        public int ContentLanguage
        {
            get { return this._contentLanguage; }
            set { this._contentLanguage = value; }
        }
        public long FolderID
        {
            get { return this._folderID; }
            set { this._folderID = value; }
        }
        public int ContentType
        {
            get { return this._contentType; }
            set { this._contentType = value; }
        }
        public int Rank
        {
            get { return this._rank; }
            set { this._rank = value; }
        }
        public string QuickLink
        {
            get { return this._quicklink; }
            set { this._quicklink = value; }
        }
        public string Summary
        {
            get { return this._summary; }
            set { this._summary = value; }
        }
        public string LastAuthor
        {
            get { return this._lastAuthor; }
            set { this._lastAuthor = value; }
        }
        public string Title
        {
            get { return this._title; }
            set { this._title = value; }
        }
        public long Size
        {
            get { return this._size; }
            set { this._size = value; }
        }
        public string Category
        {
            get { return this._category; }
            set { this._category = value; }
        }

        /// <summary>
        /// FileImage reads and writes _imagePath, a name that differs from the property. Because
        /// the constructor leaves that field unset, FileImage is the one string property that
        /// starts null.
        /// </summary>
        public string FileImage
        {
            get { return this._imagePath; }
            set { this._imagePath = value; }
        }
        public string FilePath
        {
            get { return this._filePath; }
            set { this._filePath = value; }
        }
        public string ImageIcon
        {
            get { return this._imageIcon; }
            set { this._imageIcon = value; }
        }

        public string Tags
        {
            get { return this._tags; }
            set { this._tags = value; }
        }
       
        /// <summary>
        /// The defaults are size 0, content ID 0, folder 0, rank 0, content type 1 and content
        /// language 1033. The two dates come from separate DateTime.UtcNow reads, so DateCreated
        /// and DateModified can differ by a few ticks on the same instance.
        /// </summary>
        public SearchResponseData()
        {
            _size = 0;
            _title = "";
            _lastAuthor = "";
            _summary = "";
            _contentID = 0;
            _contentLanguage = 1033;
            _contentType = 1;
            _quicklink = "";
            _folderID = 0;
            _category = "";
            _characterization = "";
            _dateModified = DateTime.UtcNow;
            _dateCreated = DateTime.UtcNow;
            _filePath = "";
            _imageIcon = "";
            _tags = "";
            _rank = 0;
        }
    }
}
