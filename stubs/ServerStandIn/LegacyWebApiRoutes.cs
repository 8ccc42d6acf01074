// Stand-in for the server's legacy SOAP WebAPI (/RelativityWebAPI/*.asmx), answering the SOAP 1.1 envelopes the
// transfer core's generated-style clients send: UserManager (log in with a user of instance.json, which opens a
// cookie session; a distributed authentication token for the session), RelativityManager (the instance settings
// as a DataSet) and FileIO (a workspace's bulk-load share: the BCPPath folder of its first SQL server holding
// one, its space report and whether it can be written). A call without a live session gets the fault the
// clients log in again on (NeedToReLoginException). The RelativityManager and FileIO calls are also answered as the
// legacy import/export REST services the service proxy calls (relativity-data-transfer-legacy/v1/...).
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Security;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using Newtonsoft.Json.Linq;

namespace ServerStandIn
{
	public partial class StandInServer
	{
		private const string WebApiPath = "/RelativityWebAPI/";
		private const string SoapNamespace = "http://tempuri.org/";
		private const string SessionCookie = "WebApiSession";
		private const string LegacyKeplerApi = "/relativity.rest/api/relativity-data-transfer-legacy/v1/";

		// Open sessions: cookie value to user name.
		private readonly ConcurrentDictionary<string, string> webApiSessions = new ConcurrentDictionary<string, string>();

		private void MapLegacyWebApiRoutes()
		{
			this.Map("POST", WebApiPath + "UserManager.asmx", c => this.Soap(c, this.UserManagerCall));
			this.Map("POST", WebApiPath + "RelativityManager.asmx", c => this.Soap(c, this.RelativityManagerCall));
			this.Map("POST", WebApiPath + "FileIO.asmx", c => this.Soap(c, this.FileIOCall));

			// The same calls as legacy import/export services behind the REST API (the service proxy's routes).
			this.Map("POST", LegacyKeplerApi + "relativity/rdc-configuration", c => this.WithData(c, data =>
				ReplyJson(c, new { Success = true, Value = this.RdcConfiguration(data) })));
			this.Map("POST", LegacyKeplerApi + "workspaces/{workspaceID}/file-io/bcp-share-path", c => this.WithData(c, data =>
				ReplyJson(c, this.BcpFolder(int.Parse(RouteValue(c, "workspaceID"))))));
		}

		private DataSet RdcConfiguration(InstanceData data)
		{
			var table = new DataTable("Table");
			table.Columns.Add("Section");
			table.Columns.Add("Name");
			table.Columns.Add("Value");
			foreach (JObject setting in data.InstanceSettings)
			{
				table.Rows.Add((string)setting["Section"], (string)setting["Name"], (string)setting["Value"]);
			}

			var dataSet = new DataSet("NewDataSet");
			dataSet.Tables.Add(table);
			dataSet.AcceptChanges();
			return dataSet;
		}

		/// <summary>
		/// Reads the envelope's call (method and parameters), runs it and writes the response envelope or a fault.
		/// </summary>
		private void Soap(HttpListenerContext context, Action<HttpListenerContext, string, Dictionary<string, string>, XmlWriter> call)
		{
			XElement body = XDocument.Parse(ReadBody(context)).Root.Elements().First(x => x.Name.LocalName == "Body");
			XElement request = body.Elements().First();
			string method = request.Name.LocalName;
			Dictionary<string, string> parameters = request.Elements().ToDictionary(x => x.Name.LocalName, x => x.Value);
			var text = new StringBuilder();
			try
			{
				using (XmlWriter writer = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true }))
				{
					writer.WriteStartElement("soap", "Envelope", "http://schemas.xmlsoap.org/soap/envelope/");
					writer.WriteStartElement("soap", "Body", "http://schemas.xmlsoap.org/soap/envelope/");
					writer.WriteStartElement(method + "Response", SoapNamespace);
					call(context, method, parameters, writer);
					writer.WriteEndElement();
					writer.WriteEndElement();
					writer.WriteEndElement();
				}
			}
			catch (SoapFault fault)
			{
				Reply(
					context,
					500,
					"<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body><soap:Fault><faultcode>soap:Server</faultcode><faultstring>"
					+ SecurityElement.Escape(fault.Message) + "</faultstring></soap:Fault></soap:Body></soap:Envelope>",
					"text/xml; charset=utf-8");
				return;
			}

			Reply(context, 200, "<?xml version=\"1.0\" encoding=\"utf-8\"?>" + text, "text/xml; charset=utf-8");
		}

		private string SessionUser(HttpListenerContext context)
		{
			Cookie cookie = context.Request.Cookies[SessionCookie];
			if (cookie == null || !this.webApiSessions.TryGetValue(cookie.Value, out string user))
			{
				throw new SoapFault("Relativity.Core.Exception.NeedToReLoginException: the session has expired or does not exist; log in again.");
			}

			return user;
		}

		private void UserManagerCall(HttpListenerContext context, string method, Dictionary<string, string> parameters, XmlWriter writer)
		{
			switch (method)
			{
				case "ClearCookiesBeforeLogin":
					Cookie old = context.Request.Cookies[SessionCookie];
					if (old != null)
					{
						this.webApiSessions.TryRemove(old.Value, out _);
					}

					break;
				case "Login":
					InstanceUser user = InstanceData.Load(this.DataFolder).Authenticate(parameters["emailAddress"], parameters["password"]);
					if (user != null)
					{
						string session = Guid.NewGuid().ToString("N");
						this.webApiSessions[session] = user.UserName;
						context.Response.Headers.Add("Set-Cookie", $"{SessionCookie}={session}; path=/");
					}

					writer.WriteElementString("LoginResult", SoapNamespace, user != null ? "true" : "false");
					break;
				case "GenerateDistributedAuthenticationToken":
					string userName = this.SessionUser(context);
					string token = Convert.ToBase64String(Encoding.UTF8.GetBytes(userName + ":" + Guid.NewGuid().ToString("N")));
					writer.WriteElementString("GenerateDistributedAuthenticationTokenResult", SoapNamespace, token);
					break;
				default:
					throw new SoapFault("Unknown UserManager method " + method);
			}
		}

		private void RelativityManagerCall(HttpListenerContext context, string method, Dictionary<string, string> parameters, XmlWriter writer)
		{
			if (method != "RetrieveRdcConfiguration")
			{
				throw new SoapFault("Unknown RelativityManager method " + method);
			}

			this.SessionUser(context);
			DataSet dataSet = this.RdcConfiguration(InstanceData.Load(this.DataFolder));

			// A DataSet travels as its schema followed by its diffgram.
			writer.WriteStartElement("RetrieveRdcConfigurationResult", SoapNamespace);
			dataSet.WriteXmlSchema(writer);
			dataSet.WriteXml(writer, XmlWriteMode.DiffGram);
			writer.WriteEndElement();
		}

		private void FileIOCall(HttpListenerContext context, string method, Dictionary<string, string> parameters, XmlWriter writer)
		{
			this.SessionUser(context);
			if (this.HttpClientFileIOCall(method, parameters, writer))
			{
				return;
			}

			string bcpFolder = this.BcpFolder(int.Parse(parameters["caseContextArtifactID"]));
			switch (method)
			{
				case "GetBcpSharePath":
					writer.WriteElementString("GetBcpSharePathResult", SoapNamespace, bcpFolder);
					break;
				case "ValidateBcpShare":
					bool valid;
					try
					{
						string probe = Path.Combine(bcpFolder, Guid.NewGuid().ToString("N") + ".tmp");
						File.WriteAllText(probe, "probe");
						File.Delete(probe);
						valid = true;
					}
					catch (IOException)
					{
						valid = false;
					}
					catch (UnauthorizedAccessException)
					{
						valid = false;
					}

					writer.WriteElementString("ValidateBcpShareResult", SoapNamespace, valid ? "true" : "false");
					break;
				case "GetBcpShareSpaceReport":
					var drive = new DriveInfo(Path.GetPathRoot(bcpFolder));
					const double MegaByte = 1024 * 1024;
					var rows = new[]
					{
						new[] { "Drive Name", drive.Name },
						new[] { "Free Space", $"{drive.AvailableFreeSpace / MegaByte:0} MB" },
						new[] { "Used Space", $"{(drive.TotalSize - drive.TotalFreeSpace) / MegaByte:0} MB" },
						new[] { "Total Space", $"{drive.TotalSize / MegaByte:0} MB" }
					};
					writer.WriteStartElement("GetBcpShareSpaceReportResult", SoapNamespace);
					foreach (string[] row in rows)
					{
						writer.WriteStartElement("ArrayOfString", SoapNamespace);
						foreach (string cell in row)
						{
							writer.WriteElementString("string", SoapNamespace, cell);
						}

						writer.WriteEndElement();
					}

					writer.WriteEndElement();
					break;
				default:
					throw new SoapFault("Unknown FileIO method " + method);
			}
		}

		/// <summary>
		/// The bulk-load folder of a workspace: the BCPPath of its first SQL server that has one.
		/// </summary>
		private string BcpFolder(int workspaceId)
		{
			InstanceData data = InstanceData.Load(this.DataFolder);
			JObject workspace = data.Workspaces.FirstOrDefault(x => (int)x["Case Artifact ID"] == workspaceId)
				?? throw new SoapFault($"The workspace {workspaceId} does not exist.");
			string bcpPath = (workspace["SqlResourceServers"] ?? new JArray())
				.Select(id => (string)data.FindServer((int)id)?["BCPPath"])
				.FirstOrDefault(x => !string.IsNullOrEmpty(x))
				?? throw new SoapFault($"The workspace {workspaceId} has no bulk-load share.");
			return Path.GetFullPath(Path.Combine(this.DataFolder, bcpPath));
		}

		private sealed class SoapFault : Exception
		{
			public SoapFault(string message)
				: base(message)
			{
			}
		}
	}
}
