/*
 * Carries one action within a script run: its name, return type, result columns, status, any
 * error, plus available actions and metadata.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    using System.Collections.Generic;
    using Shared.Models;
    using Action = Shared.Models.Action;

    public class ActionJob
    {
        public ActionJob() { }
        public string Name { get; set; }
        public ActionReturnType ReturnType { get; set; }
        public bool AllowHtmlTagsInOutput { get; set; }
        public string ErrorMessage { get; set; }
        public List<ActionColumn> Columns { get; set; }
        /// <summary>
        /// Nullable, so a job that reports no affected-row count can be told apart from one
        /// reporting zero.
        /// </summary>
        public int? RowsAffected { get; set; }
        public ActionJobStatus Status { get; set; }
        public List<Action> Actions { get; set; }
        public Meta Meta { get; set; }
    }
}
