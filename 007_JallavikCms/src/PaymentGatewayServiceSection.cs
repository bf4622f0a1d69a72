/*
 * Maps a configuration section that holds a providers collection and a defaultProvider name, which
 * must be at least one character long and is ManualPayment when not set.
 */
using System.Configuration;

public class PaymentGatewayServiceSection : ConfigurationSection {
    [ConfigurationProperty("providers")]
    public ProviderSettingsCollection Providers
    {
        get { return (ProviderSettingsCollection)base["providers"]; }
    }

    [StringValidator(MinLength = 1)]
    [ConfigurationProperty("defaultProvider", DefaultValue = "ManualPayment")]
    public string DefaultProvider
    {
        get
        {
            return (string)base["defaultProvider"];
        }
        set
        {
            base["defaultProvider"] = value;
        }
    }
}
