/*
 * Exposes a single read-only boolean switch for callers.
 */
namespace Relativity.Transfer
{
	internal interface IToggle
	{
		bool Value { get; }
	}
}
