using System;

namespace Relativity.Logging.Configuration
{
	/// <summary>
	/// Represents the specification for SQL sink configuration.
	/// </summary>
	[Serializable]
	public class SQLSinkConfig : Sink
	{
		/// <summary>
		/// This schema is substituted whenever the caller passes null or an empty schema name.
		/// </summary>
		private static readonly string _DEFAULT_SCHEMA_DBO = "dbo";

		/// <summary>
		/// Create an instance of new <see cref="SQLSinkConfig"/>
		/// </summary>
		/// <param name="name">Name of the sink</param>
		/// <param name="connectionString">The SQL connection string</param>
		/// <param name="tableName">The name of the SQL table</param>
		/// <exception cref="ArgumentNullException">connectionString</exception>
		public SQLSinkConfig(string name, string connectionString, string tableName) : this(name, connectionString, tableName, null)
		{
		}

		/// <summary>
		/// Create an instance of new <see cref="SQLSinkConfig"/>
		/// </summary>
		/// <param name="name">Name of the sink</param>
		/// <param name="connectionString">The SQL connection string</param>
		/// <param name="tableName">The name of the SQL table</param>
		/// <param name="schemaName">The SQL schema name (if not provided it will use default schema).</param>
		/// <exception cref="ArgumentNullException">connectionString</exception>
		public SQLSinkConfig(string name, string connectionString, string tableName, string schemaName) : base(name)
		{
			// The connection string is checked before the table name, so when both are missing the
			// exception names CONNECTION_STRING.
			if (string.IsNullOrEmpty(connectionString)) 
			{
				throw new ArgumentNullException(ConfigConstants.CONNECTION_STRING);
			}

			if (string.IsNullOrEmpty(tableName)) 
			{
				// An empty table name is rejected like null, under the TABLE_NAME key.
				throw new ArgumentNullException(ConfigConstants.TABLE_NAME);
			}
			
			// After this point SchemaName is never null or empty, and it falls back to "dbo".
			if (string.IsNullOrEmpty(schemaName)) {
				schemaName = _DEFAULT_SCHEMA_DBO;
			}

			this.ConnectionString = connectionString;
			this.TableName = tableName;
			// All three values are assigned only after every check has passed, so a failed
			// construction leaves no partly set instance.
			this.SchemaName = schemaName;
		}

		/// <summary>
		/// Gets the SQL connection string
		/// </summary>
		public string ConnectionString { get; private set; }

		/// <summary>
		/// Gets the name of the SQL table
		/// </summary>
		public string TableName { get; private set; }

		/// <summary>
		/// Gets the SQL schema name (if not provided it will use default schema - SchemaName ?? "dbo")
		/// </summary>
		public string SchemaName { get; private set; }

		/// <summary>
		/// Determines whether the specified <see cref="T:System.Object" /> is equal to the current <see cref="T:System.Object" />.
		/// </summary>
		/// <param name="obj">The object to compare with the current object.</param>
		/// <returns>
		///   <c>true</c> if the specified <see cref="T:System.Object" /> is equal to the current <see cref="T:System.Object" />; otherwise, <c>false</c>.
		/// </returns>
		public override bool Equals(object obj) 
		{
			bool sinkConfigsAreEqual = true;
			var config = obj as SQLSinkConfig;
			
			if (config == null)
			{
				sinkConfigsAreEqual = false;
			}
			else 
			{
				// Equality covers Name, ConnectionString and TableName, matching the fields hashed
				// below; SchemaName takes part in neither.
				sinkConfigsAreEqual = string.Equals(this.Name, config.Name, StringComparison.InvariantCulture) && 
											string.Equals(this.ConnectionString, config.ConnectionString, StringComparison.InvariantCulture) &&
											string.Equals(this.TableName, config.TableName, StringComparison.InvariantCulture);
			}

			return sinkConfigsAreEqual;
		}

		/// <summary>
		/// Serves as a hash function for a particular type. 
		/// </summary>
		/// <returns>A hash code for the current <see cref="T:System.Object" />.</returns>
		public override int GetHashCode()
		{
			unchecked
			{
				var hashCode = this.Name == null ? 0 : this.Name.GetHashCode();
				// The connection string is hashed as raw text, so reordering its keys gives a
				// different hash and breaks equality.
				hashCode = (hashCode * 397) ^ (this.ConnectionString == null ? 0 : this.ConnectionString.GetHashCode());
				hashCode = (hashCode * 397) ^ (this.TableName == null ? 0 : this.TableName.GetHashCode());
				return hashCode;
			}
		}
	}
}
