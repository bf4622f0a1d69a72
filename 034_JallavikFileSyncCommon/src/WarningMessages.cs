/*
 * Holds one cancellation message whose {0} slot is filled by string.Format.
 */
namespace Jallavik.FileSync.Common
{
    public class WarningMessages
    {
        public const string StrategyRequestedESyncCancellationMessage = "The esync request has been cancelled as the eSync Strategy '{0}' requested the same. Please try again later.";
    }
}
