/*
 * Reports a halted migration of legacy image resolution settings into the CMS and records the
 * stage at which it stopped. The constructor passes the stage to a static helper that turns it
 * into a phrase for the message, so the text and the Stage property come from the same value.
 */
using System;

namespace Jallavik.ASM.BrameRia
{
    internal class AdaptiveImageSettingMigrationException : Exception
    {
        /// <summary>
        /// Set only by the constructor, so handlers can branch on the failing stage without parsing
        /// the message.
        /// </summary>
        public AdaptiveImageSettingMigrationStage Stage { get; private set; }

        public AdaptiveImageSettingMigrationException(
                AdaptiveImageSettingMigrationStage stage,
                Exception innerException) :
            base(string.Format("The process of migrating legacy image resolution configurations from the available configuration into the CMS database was halted {0} due to the inner exception", AdaptiveImageSettingMigrationException.GetWasHaltedMessage(stage)),
                innerException)
        {
            this.Stage = stage;
        }

        /// <summary>
        /// Must be static because it runs inside the base constructor call, before the instance
        /// exists.
        /// </summary>
        private static string GetWasHaltedMessage(AdaptiveImageSettingMigrationStage stage)
        {
            string wasHaltedMessage = string.Empty;

            switch (stage)
            {
                case AdaptiveImageSettingMigrationStage.Startup:
                    wasHaltedMessage = "at startup";
                    break;
                case AdaptiveImageSettingMigrationStage.ReadSettings:
                    wasHaltedMessage = "while reading the current settings in the CMS";
                    break;
                case AdaptiveImageSettingMigrationStage.ReadLegacySettings:
                    wasHaltedMessage = "while reading the legacy settings from the configuration";
                    break;
                case AdaptiveImageSettingMigrationStage.SaveSettings:
                    wasHaltedMessage = "while saving the legacy settings into the CMS";
                    break;
                case AdaptiveImageSettingMigrationStage.ClearBreakpoints:
                    wasHaltedMessage = "while clearing the default breakpoints from the CMS";
                    break;
                case AdaptiveImageSettingMigrationStage.SaveBreakpoints:
                    wasHaltedMessage = "while reading the legacy breakpoints from the configuration and saving them into the CMS";
                    break;
                // A value with no case here, such as an integer cast to the enum, gets a generic
                // phrase rather than leaving a gap in the message.
                default:
                    wasHaltedMessage = "for an unknown reason";
                    break;
            }

            return wasHaltedMessage;
        }
    }
}
