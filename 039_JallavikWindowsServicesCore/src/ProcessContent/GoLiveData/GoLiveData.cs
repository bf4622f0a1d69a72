using System;

namespace Jallavik.WindowsServices.Core.ProcessContent.GoLiveData
{
    /// <summary>
    /// The settings of the daily go-live pass (GoLiveDataManager): whether it runs and its daily start time.
    /// </summary>
    [Serializable]
    public class GoLiveData : JallavikServiceProcessData
    {
    }
}
