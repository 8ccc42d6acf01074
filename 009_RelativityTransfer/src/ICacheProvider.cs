/*
 * Supplies the object cache repository that callers read from and write to.
 */
namespace Relativity.Transfer
{
    internal interface ICacheProvider
    {
        #region Methods

        IObjectCacheRepository GetCacheInstance();

        #endregion Methods
    }
}
