/*
 * Asks to import a library script, naming it by identifier along with a list of Relativity
 * application identifiers.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    using System.Collections.Generic;
    using Shared;
    using Shared.Models;

    public class ScriptImportRequest
    {
        public ObjectIdentifier LibraryScript { get; set; }

        public List<ObjectIdentifier> RelativityApplications { get; set; }
    }
}
