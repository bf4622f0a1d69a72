/*
 * Groups the library settings for images and for other files as two parallel sets of three
 * strings: a relative path, an extension list and a directory. The class only stores them, and
 * because none of the fields has an initializer each property returns null until it is assigned.
 * No relation between the image settings and the file settings is enforced.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable()]
    public class LibraryConfigData
    {

        /// <summary>
        /// Image settings and file settings sit in separate fields, so changing one set leaves the
        /// other untouched.
        /// </summary>
        private string m_strRelativeImages;
        private string m_strRelativeFiles;
        private string m_strImageExtensions;
        private string m_strImageDirectory;
        private string m_strFileExtensions;
        private string m_strFileDirectory;
        

        public string RelativeImages
        {
            get
            {
                return m_strRelativeImages;
            }
            set
            {
                m_strRelativeImages = value;
            }
        }

        public string RelativeFiles
        {
            get
            {
                return m_strRelativeFiles;
            }
            set
            {
                m_strRelativeFiles = value;
            }
        }

        public string ImageExtensions
        {
            get
            {
                return m_strImageExtensions;
            }
            set
            {
                m_strImageExtensions = value;
            }
        }

        public string ImageDirectory
        {
            get
            {
                return m_strImageDirectory;
            }
            set
            {
                m_strImageDirectory = value;
            }
        }

        public string FileExtensions
        {
            get
            {
                return m_strFileExtensions;
            }
            set
            {
                m_strFileExtensions = value;
            }
        }

        public string FileDirectory
        {
            get
            {
                return m_strFileDirectory;
            }
            set
            {
                m_strFileDirectory = value;
            }
        }
    }
}
