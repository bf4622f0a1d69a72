namespace Jallavik.Cms
{
    /// <summary>
    /// Contains a value for the status (ActionDisabled, ActionEnabled, or ActionPaused) of a schedule.
    /// </summary>
    /// <value>
    /// Disabled = The action is disabled, 
    /// Enabled = The action is enabled, 
    /// Paused = The action is paused
    /// </value>
    public enum ScheduleStatus : int
    {
        /// <summary>
        /// The action is disabled.
        /// </summary>
        Disabled = 0,
        /// <summary>
        /// The action is enabled.
        /// </summary>
        Enabled = 1,
        /// <summary>
        /// The action is paused.
        /// </summary>
        Paused = 2
    }
}
