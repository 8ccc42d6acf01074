/*
 * Exposes configuration documentation as an enumerable of ConfigurationDocItem entries.
 */
using System.Collections.Generic;

namespace Relativity.Transfer
{
    public interface IConfigurationDetail
    {
        IEnumerable<ConfigurationDocItem> GetDocs();
    }
}
