/*
 * Carries a script's body and the identifiers of the Relativity applications to go with it.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    using System.Collections.Generic;
    using Shared;
    using Shared.Models;

    public class ScriptRequest
    {
        public string ScriptBody { get; set; }

        public List<ObjectIdentifier> RelativityApplications { get; set; }
    }
}
