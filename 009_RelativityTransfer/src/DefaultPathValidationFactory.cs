/*
 * Creates a new PathValidationProvider on every call, with no instance cached or shared.
 */
namespace Relativity.Transfer
{
	internal class DefaultPathValidationFactory : IPathValidationFactory
	{
		public IPathValidationProvider CreatePathValidationProvider()
		{
			return new PathValidationProvider();
		}
	}
}
