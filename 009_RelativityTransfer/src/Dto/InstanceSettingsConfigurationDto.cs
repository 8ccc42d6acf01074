/*
 * Holds a cloud-instance flag and an optional maximum data rate.
 */
namespace Relativity.Transfer.Dto
{
    internal class InstanceSettingsConfigurationDto
    {
        public bool IsCloudInstance { get; set; }

        public uint? TapiMaxAllowedTargetDataRateMbps { get; set; }
    }
}
