namespace Jallavik.FileSync.Common
{
    /// <summary>The step a sync is in while it writes throttled progress messages.</summary>
    public enum PerformingStep
    {
        WaitingOnResponse = 0,
    }
}
