namespace Relativity.Services.Error
{
    using System;
    using Relativity.Services.Workspace;

    public class Error : ErrorRef
    {
        /// <summary>
        /// Workspace starts as an empty reference so callers can set its members without a null
        /// check.
        /// </summary>
        public Error()
        {
            this.Workspace = new WorkspaceRef();
        }

        /// <summary>
        /// Gets or sets full error as returned by API.
        /// </summary>
        public string FullError { get; set; }

        /// <summary>
        /// Gets or sets server name.
        /// </summary>
        public string Server { get; set; }

        /// <summary>
        /// Gets or sets source where error in API had thrown exception.
        /// </summary>
        public string Source { get; set; }

        /// <summary>
        /// Gets or sets URL of page where error had occurred.
        /// </summary>
        public string URL { get; set; }

        /// <summary>
        /// Gets or sets actions user was doing before API call.
        /// </summary>
        public string StepsToReproduce { get; set; }

        /// <summary>
        /// Gets or sets details on workspace top client side.
        /// </summary> 
        public WorkspaceRef Workspace { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether there should be email notification sent about error for SysAdmins.
        /// Default value is null.
        /// </summary>
        public bool? SendNotification { get; set; }

        /// <summary>
        /// Gets or sets an error timestamp
        /// </summary>
        public DateTime TimeStamp { get; set; }
    }
}
