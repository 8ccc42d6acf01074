namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Represents a client configuration document item.
	/// </summary>
	public sealed class ConfigurationDocItem
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="ConfigurationDocItem"/> class.
		/// </summary>
		/// <param name="attribute">
		/// The value assigned to a property with <see cref="ConfigurationDocAttribute"/>.
		/// </param>
		public ConfigurationDocItem(ConfigurationDocAttribute attribute)
		{
			if (attribute == null)
			{
				throw new ArgumentNullException("attribute");
			}

			this.Choices = attribute.Choices;
			// This relies on the attribute never holding a null DefaultValue; its constructors
			// always store at least an empty string.
			this.DefaultValue = attribute.DefaultValue.ToString();
			this.Description = attribute.Description;
			this.Key = attribute.Key;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ConfigurationDocItem"/> class.
		/// </summary>
		/// <param name="key">
		/// The name of the configuration key/value pair.
		/// </param>
		/// <param name="description">
		/// The description of the configuration key/value pair.
		/// </param>
		/// <param name="defaultValue">
		/// The default value of the configuration key/value pair.
		/// </param>
		/// <param name="choices">
		/// The colon separated list of possible choices for the configuration key/value pair.
		/// </param>
		public ConfigurationDocItem(string key, string description, string defaultValue, string choices)
		{
			if (string.IsNullOrEmpty(key))
			{
				throw new ArgumentNullException("key");
			}

			if (string.IsNullOrEmpty(description))
			{
				throw new ArgumentNullException("description");
			}

			// This overload requires a non-empty default value, while the attribute-based overload
			// accepts an empty one.
			if (string.IsNullOrEmpty(defaultValue))
			{
				throw new ArgumentNullException("defaultValue");
			}

			// Choices may be null or empty; only key, description and default value are checked.
			this.Choices = choices;
			this.Key = key;
			this.Description = description;
			this.DefaultValue = defaultValue;
		}

		/// <summary>
		/// Gets the list of possible choices for the configuration key/value pair.
		/// </summary>
		public string Choices { get; }

		/// <summary>
		/// Gets the default value of the configuration key/value pair.
		/// </summary>
		public string DefaultValue { get; }

		/// <summary>
		/// Gets the description of the configuration key/value pair.
		/// </summary>
		public string Description { get; }

		/// <summary>
		/// Gets the name of the configuration key/value pair.
		/// </summary>
		public string Key { get; }
	}
}
