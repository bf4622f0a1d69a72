namespace Jallavik.FileSync.Common
{
    /// <summary>What a method entry mark shows of the method: its full C# name.</summary>
    public enum DebugMethodEntryAction
    {
        FullCSharpMethodName = 0,
    }
}
