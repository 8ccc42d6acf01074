// Stand-in for the server's instance settings manager (Relativity.InstanceSettings/workspace/{workspaceID}/instancesettings
// under the REST API): create, read, update and delete on instance.json's InstanceSettings (the list the transfer
// core's look-ups read), checking each value against its value type and an update's lastModifiedOn against the
// stored one. Every route needs basic authentication of a user of instance.json.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Text;
using Newtonsoft.Json.Linq;
using Relativity.Services.Exceptions;

namespace ServerStandIn
{
	public partial class StandInServer
	{
		/// <summary>
		/// The routes are mapped by MapInstanceSettingRoutes, and each route parses its body
		/// through ReadInstanceSetting before any lock is taken. Changes then run inside
		/// ChangeInstanceList, so every read, check and write of instance.json happens under one
		/// lock. A duplicate name, a stale lastModifiedOn or a value that fails Apply's check
		/// throws inside that change, before the file is written back, so the stored list stays as
		/// it was. GET reads the list loaded for the request instead, and fills in Text as the
		/// ValueType when a stored setting has none.
		/// </summary>
		private const string InstanceSettingsRoute = "/relativity.rest/api/Relativity.InstanceSettings/workspace/{workspaceID}/instancesettings";

		/// <summary>
		/// The value types by their number less one, as a client sends them.
		/// </summary>
		private static readonly string[] ValueTypes =
		{
			"Text", "Integer32", "Integer64", "NonNegativeInteger32", "NonNegativeInteger64", "PositiveInteger32", "PositiveInteger64", "TrueFalse",
		};

		private void MapInstanceSettingRoutes()
		{
			this.Map("POST", InstanceSettingsRoute, context => this.WithData(context, data =>
			{
				JObject request = ReadInstanceSetting(context, out _);
				ReplyJson(context, this.ChangeInstanceList("InstanceSettings", settings =>
				{
					if (settings.Any(s => SameName(s, request)))
					{
						throw new ValidationException($"An instance setting named {request["Name"]} already exists in section {request["Section"]}.");
					}

					int id = settings.Select(s => (int)s["ArtifactID"]).DefaultIfEmpty(1000000).Max() + 1;
					var created = new JObject { ["ArtifactID"] = id, ["CreatedOn"] = DateTime.UtcNow, ["CreatedBy"] = UserOf(context.Request.Headers["Authorization"]) };
					Apply(created, request, context);
					settings.Add(created);
					return id;
				}));
			}));
			this.Map("GET", InstanceSettingsRoute + "/{instanceSettingID}", context => this.WithData(context, data =>
			{
				int id = int.Parse(RouteValue(context, "instanceSettingID"), CultureInfo.InvariantCulture);
				JObject setting = FindSetting(data.InstanceSettings, id);
				setting["ValueType"] = setting["ValueType"] ?? "Text";
				ReplyJson(context, setting);
			}));
			this.Map("PUT", InstanceSettingsRoute, context => this.WithData(context, data =>
			{
				JObject request = ReadInstanceSetting(context, out JObject body);
				this.ChangeInstanceList("InstanceSettings", settings =>
				{
					JObject stored = FindSetting(settings, (int)request["ArtifactID"]);
					if (body["lastModifiedOn"] != null && (DateTime)body["lastModifiedOn"] != ((DateTime?)stored["LastModifiedOn"] ?? DateTime.MinValue))
					{
						throw new ConflictException($"Instance setting {stored["ArtifactID"]} was modified on {stored["LastModifiedOn"]:o}, after {body["lastModifiedOn"]:o}.");
					}

					if (settings.Any(s => s != stored && SameName(s, request)))
					{
						throw new ValidationException($"An instance setting named {request["Name"]} already exists in section {request["Section"]}.");
					}

					Apply(stored, request, context);
					return stored;
				});
				Reply(context, 200, string.Empty);
			}));
			this.Map("DELETE", InstanceSettingsRoute + "/{instanceSettingID}", context => this.WithData(context, data =>
			{
				int id = int.Parse(RouteValue(context, "instanceSettingID"), CultureInfo.InvariantCulture);
				this.ChangeInstanceList("InstanceSettings", settings => settings.Remove(FindSetting(settings, id)));
				Reply(context, 200, string.Empty);
			}));
		}

		private static JObject ReadInstanceSetting(HttpListenerContext context, out JObject body)
		{
			body = JObject.Parse(ReadBody(context));
			var request = body["instanceSetting"] as JObject;
			if (string.IsNullOrWhiteSpace((string)request?["Name"]) || string.IsNullOrWhiteSpace((string)request["Section"]))
			{
				throw new ValidationException("An instance setting needs a name and a section.");
			}

			return request;
		}

		private static JObject FindSetting(IEnumerable<JToken> settings, int id)
		{
			return settings.Cast<JObject>().FirstOrDefault(s => (int)s["ArtifactID"] == id)
				?? throw new ValidationException($"Instance setting {id} does not exist.");
		}

		private static bool SameName(JToken setting, JObject request)
		{
			return string.Equals((string)setting["Name"], (string)request["Name"], StringComparison.OrdinalIgnoreCase)
				&& string.Equals((string)setting["Section"], (string)request["Section"], StringComparison.OrdinalIgnoreCase);
		}

		/// <summary>
		/// Copies the request's fields onto the stored setting, once its value fits the value type (Text when none).
		/// </summary>
		private static void Apply(JObject stored, JObject request, HttpListenerContext context)
		{
			JToken requested = request["ValueType"];
			string type = requested == null || requested.Type == JTokenType.Null ? (string)stored["ValueType"] ?? "Text"
				: requested.Type == JTokenType.Integer ? ValueTypes[(int)requested - 1] : (string)requested;
			string value = (string)request["Value"] ?? string.Empty;
			bool fits = type == "Text" || (type.EndsWith("32") && int.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, out int i) && Fits(type, i))
				|| (type.EndsWith("64") && long.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, out long l) && Fits(type, l))
				|| (type == "TrueFalse" && bool.TryParse(value, out _));
			if (!fits)
			{
				throw new ValidationException($"The value '{value}' is not a valid {type}.");
			}

			foreach (string field in new[] { "Name", "Section", "Machine", "Value", "InitialValue", "Description", "Keywords", "Notes" })
			{
				stored[field] = request[field] ?? stored[field] ?? string.Empty;
			}

			stored["ValueType"] = type;
			stored["Encrypted"] = (bool?)request["Encrypted"] ?? (bool?)stored["Encrypted"] ?? false;
			stored["LastModifiedOn"] = DateTime.UtcNow;
			stored["LastModifiedBy"] = UserOf(context.Request.Headers["Authorization"]);
		}

		private static bool Fits(string type, long value)
		{
			return type.StartsWith("Positive") ? value > 0 : !type.StartsWith("NonNegative") || value >= 0;
		}

		/// <summary>
		/// The user named in the Basic authorization header.
		/// </summary>
		private static JObject UserOf(string authorization)
		{
			string header = authorization ?? string.Empty;
			string user = header.StartsWith("Basic ") ? Encoding.UTF8.GetString(Convert.FromBase64String(header.Substring(6))).Split(':')[0] : string.Empty;
			return new JObject { ["ArtifactID"] = 0, ["Name"] = user };
		}
	}
}
