/*
 * Gives HasExtendedValue a default, so it reads "False" until set.
 */
using Jallavik.WindowsServices.Common;

public partial class ScheduleInfo
{
    private string hasExtendedValue = bool.FalseString;
    public ScheduleInfo()
    {

    }
}
