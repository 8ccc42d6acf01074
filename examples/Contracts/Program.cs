/*
 * Main picks one of three jobs by the first argument, writes the result to standard output and
 * returns the exit code. ParseConditions folds the condition words left to right into nested
 * CompositeCondition and NotCondition objects, gets each leaf from Build, and Main prints the
 * query string. RoundTrip wraps a JSON value in a field-value-pair document, reads it into typed
 * values through FVPSerializer and writes it back out. PrintTree builds a hierarchy from id:parent
 * pairs and lists its flattened nodes. An unknown job or any exception ends with exit code 1.
 */
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Globalization;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Relativity.Services;
using Relativity.Services.HierarchyExtensions;
using Relativity.Services.Objects.DataContracts;
using Relativity.Services.Objects.Serialization;

// Runs the contracts' client-side jobs on its arguments:
//   condition [not] <field> <type> <operator> <value> [and|or [not] <field> <type> <operator> <value>]...
//     type: text number decimal date bool object objects choice multichoice user; "-" for no value;
//     lists are comma separated
//   roundtrip <fieldName> <fieldType> <json value>   (JSON in, through FVPSerializer, JSON out)
//   tree <id>:<parentId> ...                          (parent 0 is a root)
internal static class Program
{
	private static int Main(string[] args)
	{
		try
		{
			// With no arguments FirstOrDefault gives null, which matches no case and falls through
			// to the usage line.
			switch (args.FirstOrDefault())
			{
				case "condition": Console.WriteLine(ParseConditions(args.Skip(1).ToList()).ToQueryString()); return 0;
				// Missing arguments make the array index throw IndexOutOfRangeException, which the
				// catch below reports.
				case "roundtrip": RoundTrip(args[1], args[2], args[3]); return 0;
				case "tree": PrintTree(args.Skip(1)); return 0;
			}
			Console.Error.WriteLine("usage: Contracts.exe condition|roundtrip|tree ... (see Program.cs)");
		}
		catch (Exception ex)
		{
			Console.Error.WriteLine(ex.GetType().Name + ": " + ex.Message);
		}
		return 1;
	}

	private static Condition ParseConditions(List<string> a)
	{
		Condition result = null;
		var join = CompositeConditionEnum.And;
		// The index moves inside the body: one step for a leading not, four for the condition and
		// one for the joining word after it.
		for (int i = 0; i < a.Count;)
		{
			bool not = a[i] == "not";
			if (not) i++;
			// Fewer than four words left after a not or a join make the list indexer throw
			// ArgumentOutOfRangeException.
			Condition next = Build(a[i], a[i + 1], a[i + 2], a[i + 3] == "-" ? null : a[i + 3]);
			next = not ? new NotCondition { Condition1 = next } : next;
			// The fold has no precedence: a or b and c becomes (a Or b) And c, and each join
			// applies to the condition that follows it.
			result = result == null ? next : new CompositeCondition { Condition1 = result, Operator = join, Condition2 = next };
			i += 4;
			// A joining word after the last condition sets join but then ends the loop, so it has
			// no effect. A word that is not an enum member throws.
			if (i < a.Count) join = (CompositeConditionEnum)Enum.Parse(typeof(CompositeConditionEnum), a[i++], true);
		}
		// With no condition words this returns null, and the ToQueryString call in Main then
		// throws, which ends in exit code 1.
		return result;
	}

	private static Condition Build(string field, string type, string op, string value)
	{
		// Operator names parse case-insensitively into the enum of the chosen condition type. An
		// unknown name throws ArgumentException.
		T Op<T>() => (T)Enum.Parse(typeof(T), op, true);
		// A "-" value arrives as null and gives a null list, not an empty one.
		List<T> List<T>(Func<string, T> parse) => value?.Split(',').Select(parse).ToList();
		// Items are taken as artifact IDs only when every comma-separated item is all digits. For
		// example, "12,34" gives List<int> {12, 34} and "Red,7" gives List<string>.
		object Choices() => value != null && value.Split(',').All(v => v.All(char.IsDigit)) ? (object)List(int.Parse) : List(v => v);
		switch (type)
		{
			case "text": return new TextCondition { Field = field, Operator = Op<TextConditionEnum>(), Value = value };
			case "number": return new WholeNumberCondition { Field = field, Operator = Op<NumericConditionEnum>(), Value = List(int.Parse) };
			case "decimal": return new DecimalCondition { Field = field, Operator = Op<NumericConditionEnum>(), Value = List(v => decimal.Parse(v, CultureInfo.InvariantCulture)) };
			// A date with no zone is assumed to be UTC, and one with an offset is converted to
			// UTC.
			case "date": return new DateTimeCondition { Field = field, Operator = Op<DateTimeConditionEnum>(), Value = List(v => DateTime.Parse(v, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal | DateTimeStyles.AssumeUniversal)) };
			// bool.Parse accepts only true or false, in any case. "-" leaves the value null.
			case "bool": return new BooleanCondition { Field = field, Operator = Op<BooleanConditionEnum>(), Value = value == null ? (bool?)null : bool.Parse(value) };
			case "object": return new ObjectCondition { Field = field, Operator = Op<ObjectConditionEnum>(), Value = List(int.Parse) };
			case "objects": return new ObjectsCondition { Field = field, Operator = Op<ObjectsConditionEnum>(), Value = List(int.Parse) };
			case "choice": return new SingleChoiceCondition { Field = field, Operator = Op<SingleChoiceConditionEnum>(), Value = Choices() };
			case "multichoice": return new MultiChoiceCondition { Field = field, Operator = Op<MultiChoiceConditionEnum>(), Value = Choices() };
			case "user": return new UserCondition { Field = field, Operator = Op<UserConditionEnum>(), Value = value };
		}
		throw new ArgumentException("unknown condition type " + type);
	}

	private static void RoundTrip(string fieldName, string fieldType, string jsonValue)
	{
		// Only the field name is JSON-escaped. The field type is spliced in as is, and the value
		// is inserted as raw JSON, so it must be valid JSON such as 5, "x" or [1,2].
		var wireIn = "{\"Field\":{\"Name\":" + JsonConvert.ToString(fieldName) + ",\"FieldType\":\"" + fieldType + "\"},\"Value\":" + jsonValue + "}";
		var serializer = new FVPSerializer();
		// ExpandoObjectConverter gives nested JSON objects as ExpandoObject, not JObject, before
		// FVPSerializer builds the typed pair.
		FieldValuePair pair = serializer.TransformForDeserialize(JsonConvert.DeserializeObject<ExpandoObject>(wireIn, new ExpandoObjectConverter()));
		Console.WriteLine("in:    " + wireIn);
		Console.WriteLine("typed: " + Describe(pair.Value));
		// StringEnumConverter writes enum values by name, not by number.
		Console.WriteLine("out:   " + JsonConvert.SerializeObject(serializer.TransformForSerialize(pair), new StringEnumConverter()));
	}

	private static string Describe(object value)
	{
		// Any sequence but a string prints as its type name with the generic suffix removed, and
		// each item is described recursively. For example, a List<int> of 1 and 2 prints as
		// List[Int32(1), Int32(2)].
		if (value is System.Collections.IEnumerable list && !(value is string))
			return value.GetType().Name.Replace("`1", "") + "[" + string.Join(", ", list.Cast<object>().Select(Describe)) + "]";
		if (value is RelativityObjectValue o) return $"RelativityObjectValue({o.ArtifactID} {o.Name})";
		if (value is Choice c) return $"Choice({c.ArtifactID} {c.Name})";
		if (value is User u) return $"User({u.ArtifactID} {u.Name})";
		return value == null ? "null" : $"{value.GetType().Name}({Convert.ToString(value, CultureInfo.InvariantCulture)})";
	}

	private static void PrintTree(IEnumerable<string> pairs)
	{
		// An argument with no colon throws IndexOutOfRangeException, and a non-integer part throws
		// FormatException.
		var items = pairs.Select(p => p.Split(':')).Select(p => new { Id = int.Parse(p[0]), ParentId = int.Parse(p[1]) }).ToList();
		foreach (var node in items.AsHierarchy(x => x.Id, x => x.ParentId).GetFlatChildren())
		{
			// The indent is two spaces per level of Depth. Left and Right are printed as the
			// hierarchy gives them.
			Console.WriteLine($"{new string(' ', node.Depth * 2)}{node.Node.Id} (depth {node.Depth}, left {node.Left}, right {node.Right})");
		}
	}
}
