/*
 * Has a single factory method that produces an IPathValidationProvider.
 */
namespace Relativity.Transfer
{
    public interface IPathValidationFactory
    {
        IPathValidationProvider CreatePathValidationProvider();
    }
}
