namespace Relativity.Transfer
{
    using System.Collections.Generic;

    /// <summary>
    /// The provider that can execute all registered path validators.
    /// </summary>
    public class PathValidationProvider : IPathValidationProvider, IPathValidator
    {
        /// <summary>
        /// Validators run in registration order, and duplicates run once per registration.
        /// </summary>
        private readonly List<IPathValidator> validators = new List<IPathValidator>();

        /// <summary>
        /// Validates the transfer path. 
        /// </summary>
        /// <returns>The failed PathValidationResult if any validation fails. Success otherwise.</returns>
        public PathValidationResult Validate(TransferPath transferPath)
        {
            // Stops at the first failed result, so later validators do not run. With no validators
            // registered, the path is Ok.
            foreach (IPathValidator pathValidator in this.validators)
            {
                PathValidationResult result = pathValidator.Validate(transferPath);
                if (!result.IsOk)
                {
                    return result;
                }
            }

            return PathValidationResult.Ok(transferPath);
        }

        /// <summary>
        /// Validates the transfer path. 
        /// </summary>
        public void Validate(IEnumerable<string> searchPaths, string targetPath)
        {
            // No result is returned here. Each validator signals failure by throwing, which stops
            // the remaining validators.
            foreach (IPathValidator validator in this.validators)
            {
                validator.Validate(searchPaths, targetPath);
            }
        }

        /// <summary>
        /// Registers new validator to be executed.
        /// </summary>
        public void Register(IPathValidator pathValidator)
        {
            this.validators.Add(pathValidator);
        }
    }
}
