// Stand-in for the server's file I/O services that the HTTP transfer client (part 016) calls: through the service
// proxy, the legacy IFileIOService (a file written in chunks into a folder of the file share, the removal of a
// half-written or temporary file, the space report of the workspace's default file share) and IWebDistributedService
// (the download of a stored file by its GUID); through the legacy WebAPI, the same calls of FileIO.asmx and the
// distributed download handler (<handler>/Download.aspx, for the session the UserManager login opened). The
// workspace's default file share is the UNCPath folder of the file share server its "Default File Location" names
// in instance.json, else that location itself; a UNC path \\host\share\rest, there and in a write, is the folder
// share/rest of the data folder.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Xml;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Relativity.Services.Exceptions;

namespace ServerStandIn
{
	public partial class StandInServer
	{
		private const string FileIoApi = "/relativity.rest/api/relativity-data-transfer-legacy/v1/workspaces/{workspaceID}/file-io/";
		private const string WebDistributedApi = "/relativity.rest/api/relativity-data-transfer-legacy/v1/workspaces/{workspaceID}/web-distributed/";

		private void MapFileIoRoutes()
		{
			this.Map("POST", FileIoApi + "begin-fill", c => this.FileIo(c, (data, request) => this.Fill((string)request["documentDirectory"], (string)request["fileName"], (string)request["b"], true)));
			this.Map("POST", FileIoApi + "file-fill", c => this.FileIo(c, (data, request) => this.Fill((string)request["documentDirectory"], (string)request["fileName"], (string)request["b"], false)));
			this.Map("POST", FileIoApi + "remove-fill", c => this.FileIo(c, (data, request) =>
			{
				File.Delete(Path.Combine(this.FileShareFolder((string)request["documentDirectory"]), (string)request["fileName"]));
				return null;
			}));
			this.Map("POST", FileIoApi + "remove-temp-file", c => this.FileIo(c, (data, request) =>
			{
				File.Delete(Path.Combine(WorkspaceFileShare(data, RouteWorkspace(c)), (string)request["fileName"]));
				return null;
			}));
			this.Map("POST", FileIoApi + "default-repository-space-report", c => this.FileIo(c, (data, request) => SpaceReport(WorkspaceFileShare(data, RouteWorkspace(c)))));
			this.Map("POST", WebDistributedApi + "temp-file", c => this.FileIo(c, (data, request) => this.Download(c, WorkspaceFileShare(data, RouteWorkspace(c)), (string)request["fileGuid"], false)));
			this.Map("POST", WebDistributedApi + "native-file", c => this.FileIo(c, (data, request) => this.Download(c, WorkspaceFileShare(data, RouteWorkspace(c)), (string)request["fileGuid"], true)));
			this.Map("GET", "/{handler}/Download.aspx", this.DownloadHandler);
		}

		private static int RouteWorkspace(HttpListenerContext context) => int.Parse(RouteValue(context, "workspaceID"));

		/// <summary>
		/// The local folder of a folder the client names: a local path as it is, a UNC path \\host\share\rest the
		/// folder share/rest of the data folder.
		/// </summary>
		private string FileShareFolder(string path)
		{
			string[] parts = (path ?? string.Empty).Split(new[] { '\\', '/' }, StringSplitOptions.RemoveEmptyEntries);
			string folder = path != null && path.StartsWith(@"\\", StringComparison.Ordinal)
				? Path.Combine(new[] { this.DataFolder }.Concat(parts.Skip(1)).ToArray())
				: Path.DirectorySeparatorChar + string.Join(Path.DirectorySeparatorChar.ToString(), parts);
			return Path.GetFullPath(folder);
		}

		/// <summary>
		/// The local folder of the workspace's default file share, found as the client's writes find it.
		/// </summary>
		private string WorkspaceFileShare(InstanceData data, int workspaceId)
		{
			JObject workspace = data.Workspaces.FirstOrDefault(x => (int)x["Case Artifact ID"] == workspaceId)
				?? throw new ServiceException($"The workspace {workspaceId} does not exist.");
			string location = (string)workspace["Default File Location"];
			JObject server = data.ResourceServers.FirstOrDefault(x => string.Equals((string)x["Name"], location, StringComparison.OrdinalIgnoreCase)
				|| string.Equals((string)x["UNCPath"], location, StringComparison.OrdinalIgnoreCase));
			return this.FileShareFolder((string)server?["UNCPath"] ?? location ?? throw new ServiceException($"The workspace {workspaceId} has no default file share."));
		}

		/// <summary>
		/// A call of the authenticated user: its JSON arguments in, its result (if any and not yet sent) as JSON out.
		/// </summary>
		private void FileIo(HttpListenerContext context, Func<InstanceData, JObject, object> call)
		{
			InstanceData data = this.Authorized(context);
			if (data != null)
			{
				object result = call(data, JObject.Parse(ReadBody(context)));
				if (!(result is bool))
				{
					Reply(context, 200, result == null ? string.Empty : JsonConvert.SerializeObject(result));
				}
			}
		}

		/// <summary>
		/// The HTTP client's calls of the legacy WebAPI's FileIO.asmx (a session's call, answered in the SOAP
		/// envelope's writer); false for a method that is not one of them.
		/// </summary>
		private bool HttpClientFileIOCall(string method, Dictionary<string, string> parameters, XmlWriter writer)
		{
			parameters.TryGetValue("documentDirectory", out string folder);
			parameters.TryGetValue("fileName", out string fileName);
			switch (method)
			{
				case "BeginFill":
				case "FileFill":
					IoAnswer answer = this.Fill(folder, fileName, parameters["b"], method == "BeginFill");
					writer.WriteStartElement(method + "Result", SoapNamespace);
					writer.WriteElementString("Filename", SoapNamespace, answer.Filename);
					writer.WriteElementString("Success", SoapNamespace, answer.Success ? "true" : "false");
					writer.WriteElementString("ErrorMessage", SoapNamespace, answer.ErrorMessage);
					writer.WriteElementString("ErrorText", SoapNamespace, answer.ErrorText);
					writer.WriteEndElement();
					return true;
				case "RemoveFill":
					File.Delete(Path.Combine(this.FileShareFolder(folder), fileName));
					return true;
				case "RemoveTempFile":
				case "GetDefaultRepositorySpaceReport":
					string share = WorkspaceFileShare(InstanceData.Load(this.DataFolder), int.Parse(parameters["caseContextArtifactID"]));
					if (method == "RemoveTempFile")
					{
						File.Delete(Path.Combine(share, fileName));
						return true;
					}

					writer.WriteStartElement(method + "Result", SoapNamespace);
					foreach (string[] row in SpaceReport(share))
					{
						writer.WriteStartElement("ArrayOfString", SoapNamespace);
						foreach (string cell in row)
						{
							writer.WriteElementString("string", SoapNamespace, cell);
						}

						writer.WriteEndElement();
					}

					writer.WriteEndElement();
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		/// BeginFill writes the first chunk into a new file (replacing one of that name), FileFill appends the next
		/// chunk to a file begun before; the answer names the file, or tells why it could not be written.
		/// </summary>
		private IoAnswer Fill(string documentDirectory, string fileName, string base64Data, bool begin)
		{
			try
			{
				string folder = this.FileShareFolder(documentDirectory);
				if (string.IsNullOrEmpty(fileName))
				{
					fileName = Guid.NewGuid().ToString();
				}

				string file = Path.Combine(folder, fileName);
				if (begin)
				{
					Directory.CreateDirectory(folder);
				}
				else if (!File.Exists(file))
				{
					throw new FileNotFoundException("No file was begun under this name: " + fileName);
				}

				byte[] data = Convert.FromBase64String(base64Data ?? string.Empty);
				using (var stream = new FileStream(file, begin ? FileMode.Create : FileMode.Append, FileAccess.Write))
				{
					stream.Write(data, 0, data.Length);
				}

				return new IoAnswer { Success = true, Filename = fileName };
			}
			catch (Exception e) when (e is IOException || e is UnauthorizedAccessException)
			{
				return new IoAnswer { Success = false, Filename = fileName, ErrorMessage = e.Message, ErrorText = e.GetType().Name };
			}
		}

		/// <summary>
		/// Name and value rows of the drive holding the folder.
		/// </summary>
		private static string[][] SpaceReport(string folder)
		{
			var drive = new DriveInfo(Path.GetPathRoot(folder));
			const double MegaByte = 1024 * 1024;
			return new[]
			{
				new[] { "Repository", folder },
				new[] { "Free Space", $"{drive.AvailableFreeSpace / MegaByte:0} MB" },
				new[] { "Used Space", $"{(drive.TotalSize - drive.TotalFreeSpace) / MegaByte:0} MB" },
				new[] { "Total Space", $"{drive.TotalSize / MegaByte:0} MB" }
			};
		}

		/// <summary>
		/// Streams a file named by its GUID: a temporary file from the workspace's default file share, a document's
		/// native from anywhere below it. The answer is sent: true.
		/// </summary>
		private bool Download(HttpListenerContext context, string folder, string name, bool native)
		{
			string file = native
				? Directory.EnumerateFiles(folder, name, SearchOption.AllDirectories).FirstOrDefault()
				: Path.Combine(folder, name);
			if (file == null || !File.Exists(file))
			{
				throw new ConflictException("The file does not exist: " + name);
			}

			context.Response.StatusCode = 200;
			context.Response.ContentType = "application/octet-stream";
			context.Response.ContentLength64 = new FileInfo(file).Length;
			using (FileStream stream = File.OpenRead(file))
			{
				stream.CopyTo(context.Response.OutputStream);
			}

			context.Response.Close();
			return true;
		}

		/// <summary>
		/// The legacy download handler: a native (ArtifactID and GUID; -1 for a temporary file) of the workspace
		/// AppID, for a session the WebAPI login opened.
		/// </summary>
		private void DownloadHandler(HttpListenerContext context)
		{
			Cookie cookie = context.Request.Cookies[SessionCookie];
			if (cookie == null || !this.webApiSessions.ContainsKey(cookie.Value))
			{
				Reply(context, 401, "{\"Message\":\"No session: log in first.\"}");
				return;
			}

			var query = context.Request.QueryString;
			if (query["GUID"] == null)
			{
				Reply(context, 404, "{\"Message\":\"Only natives and temporary files are downloaded here.\"}");
				return;
			}

			string share = WorkspaceFileShare(InstanceData.Load(this.DataFolder), int.Parse(query["AppID"]));
			this.Download(context, share, query["GUID"], query["ArtifactID"] != "-1");
		}

		/// <summary>
		/// The answer to a file write.
		/// </summary>
		private sealed class IoAnswer
		{
			public string Filename { get; set; }

			public bool Success { get; set; }

			public string ErrorMessage { get; set; }

			public string ErrorText { get; set; }
		}
	}
}
