namespace Relativity.Transfer
{
    /// <summary>
    ///     Provides a token for authentication.
    /// </summary>
    public interface IAuthenticationTokenProvider
    {
        #region Methods

        /// <summary>
        ///     Returns the token.
        /// </summary>
        /// <returns>
        ///     The unique token.
        /// </returns>
        string GenerateToken();

        #endregion Methods
    }
}
