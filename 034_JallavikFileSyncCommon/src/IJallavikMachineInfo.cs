namespace Jallavik.FileSync.Common
{
    /// <summary>Identifies the machine a database runs on (JallavikMachineInfo).</summary>
    public interface IJallavikMachineInfo
    {
        void GetServerData(string databaseName);

        string Identification { get; }
    }
}
