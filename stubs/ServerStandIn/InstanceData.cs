// Stand-in for the Relativity instance's own data (users, instance settings, credentials, resource pools and
// servers, workspaces, choices), which the server keeps in its database: here they are read from
// <dataFolder>/instance.json on every call, so an edit takes effect at once, and the managers write their changes
// back to it. A file share server's UNCPath is a folder on this machine (relative to the data folder when not rooted).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace ServerStandIn
{
	public class InstanceData
	{
		public List<InstanceUser> Users { get; set; } = new List<InstanceUser>();

		public List<JObject> InstanceSettings { get; set; } = new List<JObject>();

		public List<JObject> Credentials { get; set; } = new List<JObject>();

		public List<JObject> ResourcePools { get; set; } = new List<JObject>();

		public List<JObject> ResourceServers { get; set; } = new List<JObject>();

		public List<JObject> Workspaces { get; set; } = new List<JObject>();

		/// <summary>
		/// The choices of the workspaces' choice fields, each with its WorkspaceID.
		/// </summary>
		public List<JObject> Choices { get; set; } = new List<JObject>();

		/// <summary>
		/// The version the instance details service reports.
		/// </summary>
		public string Version { get; set; }

		/// <summary>
		/// Whether the transfer API's configuration endpoint exists (older instances lack it).
		/// </summary>
		public bool HasTapiConfigurationEndpoint { get; set; } = true;

		public static InstanceData Load(string dataFolder)
		{
			string path = Path.Combine(dataFolder, "instance.json");
			InstanceData data = File.Exists(path) ? JsonConvert.DeserializeObject<InstanceData>(File.ReadAllText(path)) : new InstanceData();
			foreach (JObject server in data.ResourceServers)
			{
				// Folders are given to the clients as full paths on this machine.
				foreach (string key in new[] { "UNCPath", "BCPPath" })
				{
					if (!string.IsNullOrEmpty((string)server[key]))
					{
						server[key] = Path.GetFullPath(Path.Combine(dataFolder, (string)server[key]));
					}
				}
			}

			return data;
		}

		public JObject FindServer(int artifactId)
		{
			return this.ResourceServers.FirstOrDefault(x => (int)x["ArtifactID"] == artifactId);
		}

		/// <summary>
		/// The user of a basic authentication header, or null when it names no user with that password.
		/// </summary>
		public InstanceUser Authenticate(string authorizationHeader)
		{
			if (authorizationHeader == null || !authorizationHeader.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase))
			{
				return null;
			}

			string[] pair = Encoding.ASCII.GetString(Convert.FromBase64String(authorizationHeader.Substring(6).Trim())).Split(new[] { ':' }, 2);
			return this.Authenticate(pair[0], pair.Length > 1 ? pair[1] : null);
		}

		public InstanceUser Authenticate(string userName, string password)
		{
			return this.Users.FirstOrDefault(x => string.Equals(x.UserName, userName, StringComparison.OrdinalIgnoreCase) && x.Password == password);
		}

		/// <summary>
		/// Keeps the items a query condition matches: clauses <c>'Field' == value</c> or <c>'Field' IN [v1, v2]</c>
		/// joined by AND, values numbers or quoted strings; an empty condition matches all.
		/// </summary>
		public static IEnumerable<JObject> Query(IEnumerable<JObject> items, string condition)
		{
			if (string.IsNullOrWhiteSpace(condition))
			{
				return items;
			}

			var clauses = new List<Func<JObject, bool>>();
			foreach (string part in Regex.Split(condition.Trim().Trim('(', ')'), @"\)?\s+AND\s+\(?", RegexOptions.IgnoreCase))
			{
				Match match = Regex.Match(part.Trim().Trim('(', ')'), @"^'((?:[^'\\]|\\.)+)'\s*(==|IN)\s*(.+)$", RegexOptions.IgnoreCase);
				if (!match.Success)
				{
					throw new ArgumentException("Invalid condition: " + condition);
				}

				string field = match.Groups[1].Value;
				List<string> values = match.Groups[2].Value == "=="
					? new List<string> { Unquote(match.Groups[3].Value.Trim()) }
					: Regex.Matches(match.Groups[3].Value.Trim().TrimStart('[').TrimEnd(']'), @"'(?:[^'\\]|\\.)*'|[^,\s]+").Cast<Match>().Select(x => Unquote(x.Value)).ToList();
				clauses.Add(item => values.Any(value => string.Equals((string)item[field], value, StringComparison.OrdinalIgnoreCase)));
			}

			return items.Where(item => clauses.All(clause => clause(item)));
		}

		/// <summary>
		/// A Kepler query result set of the items.
		/// </summary>
		public static string QueryResultSet(IEnumerable<JObject> items)
		{
			List<JObject> list = items.ToList();
			return JsonConvert.SerializeObject(new
			{
				Success = true,
				Message = string.Empty,
				TotalCount = list.Count,
				Results = list.Select(x => new { Success = true, Artifact = x })
			});
		}

		public static string ConditionOf(string queryBody)
		{
			return (string)JObject.Parse(queryBody).SelectToken("query.Condition");
		}

		private static string Unquote(string value)
		{
			return value.StartsWith("'") && value.EndsWith("'") && value.Length >= 2
				? Regex.Unescape(value.Substring(1, value.Length - 2).Replace("\\'", "'"))
				: value;
		}
	}

	public class InstanceUser
	{
		public string UserName { get; set; }

		public string Password { get; set; }
	}

	public partial class StandInServer
	{
		private readonly object instanceFileLock = new object();

		/// <summary>
		/// The instance data, or a 401 reply when the request's basic authentication names no user.
		/// </summary>
		private InstanceData Authorized(HttpListenerContext context)
		{
			InstanceData data = InstanceData.Load(this.DataFolder);
			if (data.Authenticate(context.Request.Headers["Authorization"]) == null)
			{
				Reply(context, 401, "{\"Message\":\"Invalid credentials.\"}");
				return null;
			}

			return data;
		}

		/// <summary>
		/// Reads instance.json, runs the change on its list of that name (a new list when it has none) and writes the
		/// file back, one change at a time.
		/// </summary>
		private T ChangeInstanceList<T>(string list, Func<JArray, T> change)
		{
			lock (this.instanceFileLock)
			{
				string path = Path.Combine(this.DataFolder, "instance.json");
				JObject instance = File.Exists(path) ? JObject.Parse(File.ReadAllText(path)) : new JObject();
				JArray items = instance[list] as JArray ?? (JArray)(instance[list] = new JArray());
				T result = change(items);
				File.WriteAllText(path, instance.ToString(Formatting.Indented));
				return result;
			}
		}
	}
}
