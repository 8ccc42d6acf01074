/*
 * Holds fixed strings naming the script service and its module, plus its routes; the base route
 * embeds an integer workspace ID placeholder.
 */
namespace Relativity.Services.Interfaces.Script
{
    public class ScriptConstants
    {
        public const string MODULE_PREFIX = "Relativity.Scripts";
        public const string SERVICE_MODULE_NAME = "Script Module";
        public const string SERVICE_NAME = "Script Manager";
        public const string SERVICE_ROUTE = "scripts";
        public const string BASE_SERVICE_ROUTE = "workspace/{workspaceID:int}/scripts";
    }
}
