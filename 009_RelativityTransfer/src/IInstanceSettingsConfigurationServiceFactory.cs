/*
 * Creates instance settings configuration services through one parameterless factory method.
 */
using Relativity.Transfer.InstanceSettings;

namespace Relativity.Transfer
{
    internal interface IInstanceSettingsConfigurationServiceFactory
    {
        IInstanceSettingsConfigurationService CreateInstanceSettingsConfigurationService();
    }
}
