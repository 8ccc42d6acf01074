namespace Relativity.Transfer
{
    using System.Collections.Generic;
    using System.Threading;
    using System.Threading.Tasks;

    /// <summary>
    ///     Gets instance settings from Relativity.
    /// </summary>
    internal interface IInstanceSettingRetriever
    {
        #region Methods

        /// <summary>
        ///     Returns a collection of instance settings.
        /// </summary>
        /// <param name="token">
        ///     The cancel token.
        /// </param>
        /// <returns>
        ///     The collection of instance settings.
        /// </returns>
        Task<IEnumerable<InstanceSetting>> GetAllAsync(CancellationToken token);

        /// <summary>
        ///     Returns a single instance setting.
        /// </summary>
        /// <param name="section">
        ///     The case-sensitive grouping.
        /// </param>
        /// <param name="name">
        ///     The case-sensitive name.
        /// </param>
        /// <param name="token">
        ///     The cancel token.
        /// </param>
        /// <returns>
        ///     The instance setting.
        /// </returns>
        Task<InstanceSetting> GetSingleAsync(string section, string name, CancellationToken token);

        #endregion Methods
    }
}
