namespace Jallavik.Sync.SyncServices
{
    /// <summary>
    /// Progress status of a PDF publish operation
    /// </summary>
    public enum PublishPDFProgress
    {
        /// <summary>
        /// Numbered implicitly from 0 in this order; reordering changes values.
        /// </summary>
        notUploaded,
        uploadError,
        inUpload,
        uploaded,
        notUploadedOrError,
        pdfGenerated,
        pdfGenerateError,
        pdfGeneratedOrError
    }
}
