/*
 * Base result for mass operations, with a process state string and total and completed counts, all
 * virtual so that subclasses can override them.
 */
namespace Relativity.Services.Result
{
	public class MassProcessResultSetBase
	{
		public virtual string ProcessState { get; set; }
		public virtual int TotalOperations { get; set; }
		public virtual int OperationsCompleted { get; set; }
	}
}
