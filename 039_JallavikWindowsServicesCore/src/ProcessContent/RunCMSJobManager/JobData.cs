using System;

namespace Jallavik.WindowsServices.Core.ProcessContent.RunCMSJobManager
{
    /// <summary>
    /// The settings of the weekly CMS job (JobManager): whether it runs and its daily start time.
    /// </summary>
    [Serializable]
    public class JobData : JallavikServiceProcessData
    {
    }
}
