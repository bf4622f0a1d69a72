namespace Jallavik.Sync.Entities
{
    /// <summary>Categories of the service's debug log.</summary>
    public static class LogArea
    {
        public const string ServerInfo = "serverinfo";
    }
}
