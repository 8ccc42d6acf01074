/*
 * Summarizes a job task with its job ID, a status the constructor creates empty, and nullable
 * start and completion times.
 */
using System;

namespace Relativity.Services.JobManager
{
    public class JobTaskSummary : JobTaskRef
    {
        public JobTaskSummary()
        {
            Status = new JobStatus();
        }

        public int JobID { get; set; }

        public JobStatus Status { get; set; }

        public DateTime? StartedOn { get; set; }

        public DateTime? CompletedOn { get; set; }
    }
}
