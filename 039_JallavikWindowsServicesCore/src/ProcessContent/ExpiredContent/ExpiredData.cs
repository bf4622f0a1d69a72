using System;

namespace Jallavik.WindowsServices.Core.ProcessContent.ExpiredContent
{
    /// <summary>
    /// The settings of the daily expiry pass (ExpiredDataManager): whether it runs and its daily start time.
    /// </summary>
    [Serializable]
    public class ExpiredData : JallavikServiceProcessData
    {
    }
}
