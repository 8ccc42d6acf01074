/*
 * Returned when a script run is queued; the GUID identifies the run job, alongside the actions
 * available for it.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    using System;
    using System.Collections.Generic;
    using Shared.Models;
    using Action = Shared.Models.Action;

    public class EnqueueRunJobResponse
    {
        public EnqueueRunJobResponse() { }

        public Guid RunJobID { get; set; }
        public List<Action> Actions { get; set; }
    }
}
