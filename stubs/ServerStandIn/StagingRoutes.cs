// Stand-in for the server's staging file-management service (part 009's FileShareService): browse, properties,
// item look-ups, existence checks and deletes, each on the folder of the file share server the request's
// FileshareId names (its UNCPath in instance.json). Paths are relative to that folder, '\' or '/' separated.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace ServerStandIn
{
	public partial class StandInServer
	{
		private const string StagingApi = "/Relativity.Rest/api/Relativity.StagingExplorer.Services.StagingManager.IStagingManagerModule/FileManagementService/";

		// FileShareOperationErrorCode values the client reads.
		private const int PathDoesNotExist = 2;
		private const int InvalidPath = 4;
		private const int QueryItemsLimitExceeded = 13;

		private void MapStagingRoutes()
		{
			this.Map("POST", StagingApi + "QueryAsync", c => this.Staging(c, "FileshareId", this.Browse));
			this.Map("POST", StagingApi + "QueryPropertiesAsync", c => this.Staging(c, "FileshareId", this.Properties));
			this.Map("POST", StagingApi + "GetItemAsync", c => this.Staging(c, "FileshareId", (root, r) => this.Item(root, (string)r["Path"], "Item")));
			this.Map("POST", StagingApi + "GetItemsAsync", c => this.Staging(c, "FileshareId", this.Items));
			this.Map("POST", StagingApi + "ItemExistsAsync", c => this.Staging(c, "FileshareId", (root, r) => new JObject { ["Exist"] = Exists(Resolve(root, (string)r["Path"])) }));
			this.Map("POST", StagingApi + "ItemsExistAsync", c => this.Staging(c, "FileshareId", (root, r) => new JObject { ["Exist"] = r["Paths"].All(p => Exists(Resolve(root, (string)p))) }));
			this.Map("POST", StagingApi + "DeleteAsync", c => this.Staging(c, "SourceFileshareId", this.Delete));
		}

		private static bool Exists(string path)
		{
			return path != null && (File.Exists(path) || Directory.Exists(path));
		}

		/// <summary>
		/// The full path of a share-relative path, or null when it leaves the share.
		/// </summary>
		private static string Resolve(string root, string path)
		{
			string relative = (path ?? string.Empty).Replace('\\', '/').TrimStart('/');
			string full = Path.GetFullPath(Path.Combine(root, relative));
			return (full + "/").StartsWith(root, StringComparison.Ordinal) ? full : null;
		}

		private static JObject Describe(string root, string full)
		{
			bool file = File.Exists(full);
			FileSystemInfo info = file ? (FileSystemInfo)new FileInfo(full) : new DirectoryInfo(full);
			return new JObject
			{
				["Path"] = "\\" + (full + "/").Substring(root.Length).TrimEnd('/').Replace('/', '\\'),
				["Name"] = info.Name,
				["PathType"] = file ? "file" : "directory",
				["Modified"] = info.LastWriteTimeUtc,
				["Size"] = file ? ((FileInfo)info).Length : 0
			};
		}

		private static JObject Error(int code, string message)
		{
			return new JObject { ["ErrorCode"] = code, ["Error"] = message, ["State"] = 4 };
		}

		private void Staging(HttpListenerContext context, string shareKey, Func<string, JObject, JObject> operation)
		{
			this.WithData(context, data =>
			{
				JObject request = (JObject)JObject.Parse(ReadBody(context))["request"];
				JObject server = data.FindServer((int)request[shareKey]);
				string root = server == null || !IsFileShare(server) ? null : (string)server["UNCPath"];
				if (root == null || !Directory.Exists(root))
				{
					Reply(context, 200, Error(InvalidPath, "The file share does not exist.").ToString());
					return;
				}

				JObject response = operation(root.TrimEnd('/') + "/", request);
				response["State"] = response["State"] ?? 5;
				Reply(context, 200, response.ToString(Formatting.None));
			});
		}

		private JObject Browse(string root, JObject request)
		{
			string folder = Resolve(root, (string)request["Path"]);
			if (folder == null || !Directory.Exists(folder))
			{
				return Error(PathDoesNotExist, "The path does not exist.");
			}

			List<string> entries = Directory.GetDirectories(folder).OrderBy(x => x).Concat(Directory.GetFiles(folder).OrderBy(x => x)).ToList();
			int page = (int)request["Page"], pageSize = (int)request["PageSize"], maxItems = (int)request["MaxItems"];
			var response = new JObject
			{
				["TotalCount"] = entries.Count,
				["Items"] = new JArray(entries.Skip(page * pageSize).Take(pageSize > 0 ? pageSize : entries.Count).Select(x => Describe(root, x)))
			};
			if (maxItems > 0 && entries.Count > maxItems)
			{
				response["ErrorCode"] = QueryItemsLimitExceeded;
				response["Error"] = $"The folder holds more than {maxItems} items.";
			}

			return response;
		}

		private JObject Properties(string root, JObject request)
		{
			string folder = Resolve(root, (string)request["Path"]);
			if (folder == null || !Directory.Exists(folder))
			{
				return Error(PathDoesNotExist, "The path does not exist.");
			}

			string[] files = Directory.GetFiles(folder, "*", SearchOption.AllDirectories);
			return new JObject
			{
				["TotalFiles"] = files.Length,
				["TotalFolders"] = Directory.GetDirectories(folder, "*", SearchOption.AllDirectories).Length,
				["TotalSize"] = files.Sum(x => new FileInfo(x).Length)
			};
		}

		private JObject Item(string root, string path, string key)
		{
			string full = Resolve(root, path);
			return Exists(full) ? new JObject { [key] = Describe(root, full) } : Error(PathDoesNotExist, $"The path '{path}' does not exist.");
		}

		private JObject Items(string root, JObject request)
		{
			IEnumerable<string> paths = request["DirectoriesPaths"].Concat(request["FilesPaths"]).Select(x => (string)x);
			return new JObject { ["Items"] = new JArray(paths.Select(x => Resolve(root, x)).Where(Exists).Select(x => Describe(root, x))) };
		}

		private JObject Delete(string root, JObject request)
		{
			var missing = new List<string>();
			foreach (JToken source in request["SourcePaths"])
			{
				string full = Resolve(root, (string)source["Path"]);
				if ((bool)source["IsFile"] && full != null && File.Exists(full))
				{
					File.Delete(full);
				}
				else if (!(bool)source["IsFile"] && full != null && Directory.Exists(full) && full + "/" != root)
				{
					Directory.Delete(full, true);
				}
				else
				{
					missing.Add((string)source["Path"]);
				}
			}

			return missing.Count == 0
				? new JObject()
				: new JObject { ["ErrorCode"] = PathDoesNotExist, ["Error"] = "Not found: " + string.Join(", ", missing), ["State"] = 6 };
		}
	}
}
