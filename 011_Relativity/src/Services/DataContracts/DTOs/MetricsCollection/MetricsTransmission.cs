/*
 * Carries a batch of metrics together with the instance name and account they belong to.
 */
using System.Collections.Generic;

namespace Relativity.Services.DataContracts.DTOs.MetricsCollection
{
    public class MetricsTransmission
    {
        List<Metric> _metrics;

        public MetricsTransmission(string instanceName, string account, List<Metric> metrics)
        {
            this.InstanceName = instanceName;
            this.Account = account;
            this.Metrics = metrics;
        }

        public MetricsTransmission()
        {
        }

        public string InstanceName { get; set; }

        public string Account { get; set; }

        public List<Metric> Metrics
        {
            get
            {
                // The list is created on first read, so Metrics never returns null, even after the
                // parameterless constructor or after null is assigned.
                if (this._metrics == null)
                {
                    this._metrics = new List<Metric>();
                }
                return this._metrics;
            }
            set
            {
                this._metrics = value;
            }
        }
    }
}
