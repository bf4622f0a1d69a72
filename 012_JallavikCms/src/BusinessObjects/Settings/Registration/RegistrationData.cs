namespace Jallavik.Cms.BusinessObjects.Settings.Registration
{
    /// <summary>
    /// Registration data object.
    /// </summary>
    public class RegistrationData
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RegistrationData"/> class.
        /// </summary>
        public RegistrationData()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RegistrationData"/> class.
        /// </summary>
        /// <param name="fileId">Registration code</param>
        public RegistrationData(string fileId)
        {
            // Both the id and the path are left null by the empty constructor.
            FileId = fileId;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RegistrationData"/> class.
        /// </summary>
        /// <param name="fileId">Registration code</param>
        /// <param name="filePath">Absolute path to registration file</param>
        public RegistrationData(string fileId, string filePath) : this(fileId)
        {
            // The path is an absolute path to the registration file.
            FilePath = filePath;
        }

        /// <summary>
        /// Gets or sets the file id
        /// </summary>
        public string FileId { get; set; }

        /// <summary>
        /// Gets or sets the file path; 
        /// </summary>
        public string FilePath { get; set; }
    }
}
