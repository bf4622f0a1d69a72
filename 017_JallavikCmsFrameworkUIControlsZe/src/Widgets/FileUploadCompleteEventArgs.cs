/*
 * Event data holding one string, set in the constructor; FileUploadBase passes its postback
 * argument as FileName.
 */
using System;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class FileUploadCompleteEventArgs : EventArgs
    {
        public FileUploadCompleteEventArgs(string fileName)
        {
            this.FileName = fileName;
        }

        public string FileName { get; private set; }
    }
}
