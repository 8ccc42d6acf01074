/*
 * Reports a whole script run: its status, the job for each action, any error, plus available
 * actions and metadata.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    using System.Collections.Generic;
    using Shared.Models;

    public class RunJob
    {
        public RunJob() { }

        public RunJobStatus Status { get; set; }
        public List<ActionJob> ActionJobs { get; set; }
        public string ErrorMessage { get; set; }
        public List<Action> Actions { get; set; }
        public Meta Meta { get; set; }
    }
}
