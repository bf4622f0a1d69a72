/*
 * Holds a numeric type id, two strings, and a width and height as plain get/set properties. The
 * setters store whatever they are given, including null or negative values, without any checks.
 */
namespace Jallavik.ASM.BrameRia {

    public class PhotoGalleryMetadata {

        private long _metaTypeId;
        private string _mapAddress;
        private string _description;
        private int _width;
        private int _height;

        public PhotoGalleryMetadata() {
            // Defaults are -1 for the id and the height, empty strings, and a width of 800.
            // Nothing here derives one dimension from the other.
            _metaTypeId =  -1;
            _mapAddress = "";
            _description = "";
            _width = 800;
            _height = -1;
        }

        public long MetaTypeId {
            set {
                _metaTypeId = value;
            }
            get {
                return _metaTypeId;
            }
        }

        public string MapAddress {
            set {
                _mapAddress = value;
            }
            get {
                return _mapAddress;
            }
        }

        public string Description {
            set {
                _description = value;
            }
            get {
                return _description;
            }
        }
        public int Width {
            set {
                _width = value;
            }
            get {
                return _width;
            }
        }
        public int Height {
            set {
                _height = value;
            }
            get {
                return _height;
            }
        }
    }
}
