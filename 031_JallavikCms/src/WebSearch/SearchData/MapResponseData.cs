/*
 * Holds one map search result. It carries the content's identity (ID, language, folder and type),
 * its position (latitude, longitude and distance), display text and a timestamp, all as plain
 * get/set properties with no validation.
 */
using System;

namespace Jallavik.Cms.WebSearch.SearchData
{
    public class MapResponseData
    {
        Int64 _contentID;
        Int32 _contentLanguage;
        Int64 _folderID;
        Int32 _contentType;
        /// <summary>
        /// Coordinates and distance are plain doubles with no range check; any value is kept as
        /// given.
        /// </summary>
        double _longitude;
        double _distance;
        double _latitude;
        string _metaInfo;
        string _summary;
        string _quicklink;
        string _title;
        string _address;
        string _description;
        string _mapCategories;
        DateTime _mapTime;

        /// <summary>
        /// ContentID and FolderID are 64-bit, while ContentLanguage and ContentType are 32-bit, the
        /// same widths PrivateContentData uses.
        /// </summary>
        public Int64 ContentID
        {
            get { return _contentID; }
            set { _contentID = value; }
        }

        public Int32 ContentLanguage
        {
            get { return _contentLanguage; }
            set { _contentLanguage = value; }
        }

        public Int64 FolderID
        {
            get { return _folderID; }
            set { _folderID = value; }
        }

        public Int32 ContentType
        {
            get { return _contentType; }
            set { _contentType = value; }
        }
        public double Longitude
        {
            get { return _longitude; }
            set { _longitude = value; }
        }
        public double Distance
        {
            get { return _distance; }
            set { _distance = value; }
        }
        public double Latitude
        {
            get { return _latitude; }
            set { _latitude = value; }
        }
        public string MetaInfo
        {
            get { return _metaInfo; }
            set { _metaInfo = value; }
        }
        public string Summary
        {
            get { return _summary; }
            set { _summary = value; }
        }
        public string Quicklink
        {
            get { return _quicklink; }
            set { _quicklink = value; }
        }
        public string Title
        {
            get { return _title; }
            set { _title = value; }
        }
        public string Address
        {
            get { return _address; }
            set { _address = value; }
        }
        public string Description
        {
            get { return _description; }
            set { _description = value; }
        }
        public string MapCategories
        {
            get { return _mapCategories; }
            set { _mapCategories = value; }
        }
        public DateTime MapTime
        {
            get { return _mapTime; }
            set { _mapTime = value; }
        }

        /// <summary>
        /// Text fields start as "", so readers get an empty string rather than null. IDs, type and
        /// Distance stay 0, and MapTime stays DateTime.MinValue until set.
        /// </summary>
        public MapResponseData()
        {
            _title = "";
            _summary = "";
            _quicklink = "";
            _metaInfo = "";
            _longitude = 0;
            _latitude = 0;
            _address = "";
            _description = "";
            _mapCategories = "";
        }
    }
}
