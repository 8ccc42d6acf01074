/*
 * Declares data shapes and service contracts for logging setup, workspace resource details,
 * object-rule routing and object queries; none of the types has behavior of its own.
 * Configuration, Rule and Sink objects are the payloads that the three logging manager interfaces
 * list and create, and Configuration and Rule are also the payloads they delete. Each service
 * interface extends IDisposable, so a caller that obtains one should dispose it after use. The
 * query interface repeats each method in overloads that add a cancellation token, a progress
 * reporter, or both, to the same arguments.
 */
namespace Relativity.Services.LoggingConfig {
    /// <summary>
    /// Holds an integer Order and a LoggingEnabled switch alongside the MachineName, System,
    /// SubSystem and Application strings that Rule also carries; DeleteAsync receives the whole
    /// object rather than just its Id.
    /// </summary>
    public class Configuration {
        public Configuration() { }
        public int Id { get; set; }
        public int Order { get; set; }
        public string MachineName { get; set; }
        public string System { get; set; }
        public string SubSystem { get; set; }
        public string Application { get; set; }
        public bool LoggingEnabled { get; set; }
    }
    /// <summary>
    /// Only Name is modeled, so what GetAllAsync returns holds none of the location, endpoint,
    /// connection string or token passed to the create methods.
    /// </summary>
    public class Sink { public Sink() { } public string Name { get; set; } }
    public class Rule {
        public Rule() { }
        public int Id { get; set; }
        public int Order { get; set; }
        public string MachineName { get; set; }
        public string System { get; set; }
        public string SubSystem { get; set; }
        public string Application { get; set; }
        public string LoggingLevel { get; set; }
        /// <summary>
        /// Sinks are plain strings, not Sink objects, and the parameterless constructor leaves this
        /// list null, so it must be assigned before anything is added to it.
        /// </summary>
        public global::System.Collections.Generic.List<string> Sinks { get; set; }
    }
}
namespace Relativity.Services.Interfaces.Workspace.Models {
    /// <summary>
    /// Every identifier is constrained to ObjectIdentifier or a subclass; ResourcePool is exposed
    /// directly while the other four members are wrapped in Securable.
    /// </summary>
    public class ResourceInformation<TObjectIdentifier> where TObjectIdentifier : Relativity.Services.Interfaces.Shared.Models.ObjectIdentifier {
        public ResourceInformation() { }
        public TObjectIdentifier ResourcePool { get; set; }
        public Relativity.Services.Interfaces.Shared.Securable<TObjectIdentifier> DefaultFileRepository { get; set; }
        public Relativity.Services.Interfaces.Shared.Securable<TObjectIdentifier> DataGridFileRepository { get; set; }
        public Relativity.Services.Interfaces.Shared.Securable<TObjectIdentifier> DefaultCacheLocation { get; set; }
        public Relativity.Services.Interfaces.Shared.Securable<TObjectIdentifier> SqlServer { get; set; }
    }
}
namespace Relativity.Services.Interfaces.ObjectRules {
    public class ObjectRuleConstants {
        public ObjectRuleConstants() { }
        /// <summary>
        /// Being const, these strings are copied into calling assemblies at compile time, so
        /// changing either value needs those callers rebuilt.
        /// </summary>
        public const string MODULE_PREFIX = "Relativity.ObjectRules";
        /// <summary>
        /// The workspaceID segment uses the {name:int} attribute-routing constraint, so only
        /// integer values match this route.
        /// </summary>
        public const string BASE_SERVICE_ROUTE = "workspace/{workspaceID:int}";
    }
}
namespace Relativity.Services.LoggingConfig {
    /// <summary>
    /// The attributes give the service a display name and mark its audience Private; the other two
    /// logging managers follow the same pattern.
    /// </summary>
    [Relativity.Kepler.Services.WebServiceAttribute("Logging Configuration Manager")]
    [Relativity.Kepler.Services.ServiceAudienceAttribute(Relativity.Kepler.Services.Audience.Private)]
    public interface ILoggingConfigurationManager : System.IDisposable {
        System.Threading.Tasks.Task<System.Collections.Generic.ICollection<Configuration>> GetAllAsync();
        System.Threading.Tasks.Task CreateAsync(Configuration configuration);
        System.Threading.Tasks.Task DeleteAsync(Configuration configuration);
    }
    [Relativity.Kepler.Services.WebServiceAttribute("Logging Rule Manager")]
    [Relativity.Kepler.Services.ServiceAudienceAttribute(Relativity.Kepler.Services.Audience.Private)]
    public interface ILoggingRuleManager : System.IDisposable {
        System.Threading.Tasks.Task<System.Collections.Generic.ICollection<Rule>> GetAllAsync();
        System.Threading.Tasks.Task CreateAsync(Rule rule);
        System.Threading.Tasks.Task DeleteAsync(Rule rule);
    }
    [Relativity.Kepler.Services.WebServiceAttribute("Logging Sink Manager")]
    [Relativity.Kepler.Services.ServiceAudienceAttribute(Relativity.Kepler.Services.Audience.Private)]
    public interface ILoggingSinkManager : System.IDisposable {
        System.Threading.Tasks.Task<System.Collections.Generic.ICollection<Sink>> GetAllAsync();
        /// <summary>
        /// Each sink kind has its own create method that takes a name plus settings specific to
        /// that kind.
        /// </summary>
        System.Threading.Tasks.Task CreateFileSinkAsync(string name, string logFileLocation, int maxFileSize);
        System.Threading.Tasks.Task CreateDataGridSinkAsync(string name, string dataGridEndPoint);
        System.Threading.Tasks.Task CreateSqlSinkAsync(string name, string connectionString, string tableName);
        System.Threading.Tasks.Task CreateLogentriesSinkAsync(string name, string token);
    }
}
namespace Relativity.Services.ObjectQuery {
    /// <summary>
    /// Marked Obsolete, so compiling code that calls this interface produces a warning.
    /// </summary>
    [System.Obsolete("As of Relativity 11, Object Query Manager has been deprecated. Please use Object Manager instead.")]
    [Relativity.Kepler.Services.WebServiceAttribute("Object Query Manager")]
    [Relativity.Kepler.Services.ServiceAudienceAttribute(Relativity.Kepler.Services.Audience.Private)]
    public interface IObjectQueryManager : System.IDisposable {
        /// <summary>
        /// The overloads below take the same arguments and add a CancellationToken, an IProgress of
        /// ProgressReport, or both, in that order.
        /// </summary>
        System.Threading.Tasks.Task<ObjectQueryResultSet> QueryAsync(int workspaceId, int artifactTypeId, Query query, int start, int length, int[] includePermissions, string queryToken);
        System.Threading.Tasks.Task<ObjectQueryResultSet> QueryAsync(int workspaceId, int artifactTypeId, Query query, int start, int length, int[] includePermissions, string queryToken, System.Threading.CancellationToken cancel);
        System.Threading.Tasks.Task<ObjectQueryResultSet> QueryAsync(int workspaceId, int artifactTypeId, Query query, int start, int length, int[] includePermissions, string queryToken, System.IProgress<Relativity.Services.DataContracts.DTOs.ProgressReport> progress);
        System.Threading.Tasks.Task<ObjectQueryResultSet> QueryAsync(int workspaceId, int artifactTypeId, Query query, int start, int length, int[] includePermissions, string queryToken, System.Threading.CancellationToken cancel, System.IProgress<Relativity.Services.DataContracts.DTOs.ProgressReport> progress);
        /// <summary>
        /// Follows the same overload pattern as QueryAsync, selecting by a field name string rather
        /// than a Query.
        /// </summary>
        System.Threading.Tasks.Task<ObjectQueryUniqueFieldValuesResult> QueryUniqueFieldValuesAsync(int workspaceId, int artifactTypeId, string fieldName);
        System.Threading.Tasks.Task<ObjectQueryUniqueFieldValuesResult> QueryUniqueFieldValuesAsync(int workspaceId, int artifactTypeId, string fieldName, System.Threading.CancellationToken cancel);
        System.Threading.Tasks.Task<ObjectQueryUniqueFieldValuesResult> QueryUniqueFieldValuesAsync(int workspaceId, int artifactTypeId, string fieldName, System.IProgress<Relativity.Services.DataContracts.DTOs.ProgressReport> progress);
        System.Threading.Tasks.Task<ObjectQueryUniqueFieldValuesResult> QueryUniqueFieldValuesAsync(int workspaceId, int artifactTypeId, string fieldName, System.Threading.CancellationToken cancel, System.IProgress<Relativity.Services.DataContracts.DTOs.ProgressReport> progress);
    }
}
