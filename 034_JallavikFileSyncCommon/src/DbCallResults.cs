namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// The outcomes of a stored-procedure call that the handlers set themselves (the procedure
    /// sets the others). Negative, so a result carrying one of them is not successful, and apart
    /// from the procedures' own codes (-1 to -25).
    /// </summary>
    public enum DbCallResults
    {
        Unknown = -99,
        ParameterInvalid = -98,
        Exception = -97
    }
}
