/*
 * Turns loosely typed deserialized data into a concrete script input and returns models unchanged
 * for serialization. Data already typed as a single or multiple input passes straight through;
 * anything else is probed for Id and Value, from dictionary keys for an ExpandoObject or from
 * public properties otherwise. The runtime type of Value then picks the subclass: a list of
 * strings or another object sequence gives a multiple input, anything else a single input holding
 * the value as text.
 */
namespace Relativity.Services.Interfaces.Scripts.Serialization
{
    using System;
    using System.Collections.Generic;
    using System.Dynamic;
    using System.Linq;
    using System.Reflection;
    using Kepler.Serialization;
    using Models;

    public class ScriptInputSerializer : IModelSerializer<ScriptInput>
    {
        /// <inheritdoc/>
        public ScriptInput TransformForDeserialize(object data)
        {
            // Left null when data is null, so null input yields null.
            ScriptInput result = null;

            if (data != null)
            {
                if (data is SingleScriptInput)
                {
                    result = (SingleScriptInput)data;
                }
                else if (data is MultipleScriptInput)
                {
                    result = (MultipleScriptInput)data;
                }
                else
                {
                    var dynamicData = GetInputProperties(data);

                    var id = dynamicData.Item1;
                    var value = dynamicData.Item2;

                    // A string is not an IEnumerable<object>, as char is a value type, so it
                    // reaches the single branch; a List<object> holding "a" and 1 takes the middle
                    // branch and becomes "a" and "1".
                    if (value is List<string>)
                    {
                        result = new MultipleScriptInput
                        {
                            ID = id,
                            Value = (List<string>)value
                        };
                    }
                    else if (value is IEnumerable<object>)
                    {
                        var enumerableValue = (IEnumerable<object>)value;

                        result = new MultipleScriptInput
                        {
                            ID = id,
                            Value = enumerableValue.Select(GetString).ToList()
                        };
                    }
                    else
                    {
                        result = new SingleScriptInput
                        {
                            ID = id,
                            Value = GetString(value)
                        };
                    }
                }
            }

            return result;
        }

        /// <inheritdoc/>
        public object TransformForSerialize(ScriptInput model)
        {
            return model;
        }

        /// <summary>
        /// Strings come back unchanged, null stays null, and anything else uses ToString(), so true
        /// becomes "True".
        /// </summary>
        private static string GetString(object value)
        {
            var result = value as string;

            if (result == null)
            {
                if (value == null)
                {
                    return null;
                }

                result = value.ToString();
            }

            return result;
        }

        /// <summary>
        /// Tries the exact name, then upper case, then lower case, so "Id" finds a property named
        /// Id, ID or id but not iD.
        /// </summary>
        private static PropertyInfo GetPropertyInfo(Type type, string propertyName)
        {
            return type.GetProperty(propertyName) ??
                type.GetProperty(propertyName.ToUpper()) ??
                type.GetProperty(propertyName.ToLower());
        }

        /// <summary>
        /// After exact, upper and lower-case keys, scans all keys ignoring case, so "Value" also
        /// matches "vAlUe"; with no match the default pair gives null.
        /// </summary>
        private static object GetPropertyValue(IDictionary<string, object> dataDictionary, string propertyName)
        {
            object value = null;

            if (!dataDictionary.TryGetValue(propertyName, out value) &&
                !dataDictionary.TryGetValue(propertyName.ToUpper(), out value) &&
                !dataDictionary.TryGetValue(propertyName.ToLower(), out value))
            {
                value = dataDictionary
                    .FirstOrDefault(t => string.Equals(
                        t.Key,
                        propertyName,
                        StringComparison.InvariantCultureIgnoreCase))
                    .Value;
            }

            return value;
        }

        private static Tuple<string, object> GetInputProperties(object data)
        {
            string id = null;
            object value = null;

            // An ExpandoObject's members are dictionary entries rather than CLR properties, so
            // reflection would not see them.
            if (data is ExpandoObject)
            {
                var dictionary = data as IDictionary<string, object>;
                if (dictionary != null)
                {
                    id = GetString(GetPropertyValue(dictionary, "Id"));
                    value = GetPropertyValue(dictionary, "Value");
                }
            }
            else
            {
                var dataType = data.GetType();

                var propertyUnderTest = GetPropertyInfo(dataType, "Id");

                if (propertyUnderTest != null)
                {
                    id = GetString(propertyUnderTest.GetValue(data));
                }

                propertyUnderTest = GetPropertyInfo(dataType, "Value");

                if (propertyUnderTest != null)
                {
                    value = propertyUnderTest.GetValue(data);
                }
            }

            return new Tuple<string, object>(id, value);
        }
    }
}
