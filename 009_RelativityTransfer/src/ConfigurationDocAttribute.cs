namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Defines an attribute that can be applied to property members to provide client configuration documention.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	public sealed class ConfigurationDocAttribute : Attribute
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="ConfigurationDocAttribute"/> class.
		/// </summary>
		/// <param name="key">
		/// The name of the property in the actual configuration key/value pair.
		/// </param>
		/// <param name="description">
		/// The description of the configuration key/value pair.
		/// </param>
		public ConfigurationDocAttribute(string key, string description)
				: this(key, description, null, string.Empty)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ConfigurationDocAttribute"/> class.
		/// </summary>
		/// <param name="key">
		/// The name of the property in the actual configuration key/value pair.
		/// </param>
		/// <param name="description">
		/// The description of the configuration key/value pair.
		/// </param>
		/// <param name="defaultValue">
		/// The default value of the key/value pair.
		/// </param>
		public ConfigurationDocAttribute(string key, string description, object defaultValue)
				: this(key, description, defaultValue, string.Empty)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ConfigurationDocAttribute"/> class.
		/// </summary>
		/// <param name="key">
		/// The name of the property in the actual configuration key/value pair.
		/// </param>
		/// <param name="description">
		/// The description of the configuration key/value pair.
		/// </param>
		/// <param name="defaultValue">
		/// The default value of the key/value pair.
		/// </param>
		/// <param name="choices">
		/// Provide a colon separated list of possible choices.  Single text value or name of an enum.
		/// </param>
		public ConfigurationDocAttribute(string key, string description, object defaultValue, string choices)
		{
			// An empty key is rejected with ArgumentNullException, the same as a null key.
			if (string.IsNullOrEmpty(key))
			{
				throw new ArgumentNullException("key");
			}

			if (string.IsNullOrEmpty(description))
			{
				throw new ArgumentNullException("description");
			}

			// Choices is kept as given, so the string overloads leave it empty unless a caller
			// passes one.
			this.Choices = choices;
			// A null default is stored as an empty string, so DefaultValue is never null and
			// readers can call ToString on it.
			this.DefaultValue = defaultValue?.ToString() ?? string.Empty;
			this.Description = description;
			this.Key = key;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ConfigurationDocAttribute"/> class.
		/// </summary>
		/// <param name="key">
		/// The name of the property in the actual configuration key/value pair.
		/// </param>
		/// <param name="description">
		/// The description of the configuration key/value pair.
		/// </param>
		/// <param name="defaultValue">
		/// The default value of the key/value pair.
		/// </param>
		/// <param name="choices">
		/// Provide a colon separated list of possible choices.  Single text value or name of an enum.
		/// </param>
		public ConfigurationDocAttribute(string key, string description, object defaultValue, Type choices)
		{
			if (string.IsNullOrEmpty(key))
			{
				throw new ArgumentNullException("key");
			}

			if (string.IsNullOrEmpty(description))
			{
				throw new ArgumentNullException("description");
			}

			// A non-enum or null type leaves Choices null, unlike the string overloads, which
			// default it to an empty string.
			if (choices != null && choices.IsEnum)
			{
				// Enum names are joined with a pipe, not a colon; for an enum with members A and B
				// this yields "A|B".
				this.Choices = string.Join("|", Enum.GetNames(choices));
			}

			// The default is stored as its string form, so an enum default becomes its member
			// name.
			this.DefaultValue = defaultValue?.ToString() ?? string.Empty;
			this.Description = description;
			this.Key = key;
		}

		/// <summary>
		/// Gets the list of possible choices for the configuration key/value pair.
		/// </summary>
		public string Choices { get; }

		/// <summary>
		/// Gets the default value of the configuration key/value pair.
		/// </summary>
		public object DefaultValue { get; }

		/// <summary>
		/// Gets the description of the configuration key/value pair.
		/// </summary>
		public string Description { get; }

		/// <summary>
		/// Gets the name of the property in the actual configuration key/value pair.  
		/// </summary>
		public string Key { get; }
	}
}
