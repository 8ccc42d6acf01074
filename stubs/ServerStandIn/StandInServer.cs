// Stand-in for the web-service server (REST services and the legacy SOAP WebAPI), which cannot be had here.
// It listens on localhost and answers the routes the project's code calls; each area of routes is in a file
// of its own (a partial of this class) and works on the data folder given at the start.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Net;
using System.Text;
using System.Threading;
using Relativity.Services.Exceptions;

namespace ServerStandIn
{
	/// <summary>
	/// The server: routes are matched on the verb and the path (case-insensitive, without the query); a path segment
	/// written {name} matches any segment, read by the handler through <see cref="RouteValue"/>. An exception a handler
	/// throws is the reply's fault: the status of its FaultCode attribute (else 500) and {Message, ErrorType} as body.
	/// </summary>
	public partial class StandInServer : IDisposable
	{
		private readonly HttpListener listener = new HttpListener();
		private readonly Dictionary<string, Action<HttpListenerContext>> routes =
			new Dictionary<string, Action<HttpListenerContext>>(StringComparer.OrdinalIgnoreCase);
		private static readonly ConcurrentDictionary<HttpListenerContext, Dictionary<string, string>> RouteValues =
			new ConcurrentDictionary<HttpListenerContext, Dictionary<string, string>>();

		public StandInServer(int port, string dataFolder)
		{
			this.Port = port;
			this.DataFolder = Path.GetFullPath(dataFolder);
			Directory.CreateDirectory(this.DataFolder);
			this.MapRoutes();
			this.listener.Prefixes.Add($"http://localhost:{port}/");
		}

		public string DataFolder { get; }

		public int Port { get; }

		public Uri BaseAddress => new Uri($"http://localhost:{this.Port}/");

		/// <summary>
		/// Each area's file adds its routes here.
		/// </summary>
		partial void MapRoutes();

		public void Map(string verb, string path, Action<HttpListenerContext> handler)
		{
			this.routes[verb + " " + path.TrimEnd('/')] = handler;
		}

		public void Start()
		{
			this.listener.Start();
			new Thread(this.Listen) { IsBackground = true }.Start();
			this.StartSignalR();
		}

		public void Dispose()
		{
			this.listener.Close();
			this.signalR?.Dispose();
		}

		public static void Reply(HttpListenerContext context, int status, string body, string contentType = "application/json")
		{
			byte[] bytes = Encoding.UTF8.GetBytes(body ?? string.Empty);
			context.Response.StatusCode = status;
			context.Response.ContentType = contentType;
			context.Response.ContentLength64 = bytes.Length;
			context.Response.OutputStream.Write(bytes, 0, bytes.Length);
			context.Response.Close();
		}

		private static void ReplyJson(HttpListenerContext context, object value)
		{
			Reply(context, 200, Newtonsoft.Json.JsonConvert.SerializeObject(value));
		}

		/// <summary>
		/// The path segment that stood where the route has {name}.
		/// </summary>
		private static string RouteValue(HttpListenerContext context, string name)
		{
			return RouteValues.TryGetValue(context, out var values) && values.TryGetValue(name, out var value) ? Uri.UnescapeDataString(value) : null;
		}

		private static string ReadBody(HttpListenerContext context)
		{
			using (var reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
			{
				return reader.ReadToEnd();
			}
		}

		private void Listen()
		{
			while (this.listener.IsListening)
			{
				HttpListenerContext context;
				try
				{
					context = this.listener.GetContext();
				}
				catch (Exception)
				{
					return;
				}

				ThreadPool.QueueUserWorkItem(_ => this.Handle(context));
			}
		}

		private void Handle(HttpListenerContext context)
		{
			string key = context.Request.HttpMethod + " " + context.Request.Url.AbsolutePath.TrimEnd('/');
			Console.WriteLine(key);
			try
			{
				Action<HttpListenerContext> handler = this.routes.TryGetValue(key, out var exact) ? exact : this.MatchTemplate(context, key);
				if (handler != null)
				{
					handler(context);
				}
				else
				{
					Reply(context, 404, "{\"Message\":\"No route: " + key + "\"}");
				}
			}
			catch (Exception exception)
			{
				Console.WriteLine(exception);
				try
				{
					var status = exception.GetType().GetCustomAttribute<FaultCodeAttribute>(true)?.StatusCode ?? HttpStatusCode.InternalServerError;
					Reply(context, (int)status, Newtonsoft.Json.JsonConvert.SerializeObject(new { Message = exception.Message, ErrorType = exception.GetType().FullName }));
				}
				catch (Exception)
				{
					// the reply was already sent
				}
			}
			finally
			{
				RouteValues.TryRemove(context, out _);
			}
		}

		private Action<HttpListenerContext> MatchTemplate(HttpListenerContext context, string key)
		{
			string[] segments = key.Split('/');
			foreach (var route in this.routes.Where(route => route.Key.Contains("{")))
			{
				string[] template = route.Key.Split('/');
				if (template.Length != segments.Length)
				{
					continue;
				}

				var values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
				bool matches = true;
				for (int i = 0; i < template.Length && matches; i++)
				{
					if (template[i].StartsWith("{") && template[i].EndsWith("}"))
					{
						values[template[i].Trim('{', '}')] = segments[i];
					}
					else
					{
						matches = string.Equals(template[i], segments[i], StringComparison.OrdinalIgnoreCase);
					}
				}

				if (matches)
				{
					RouteValues[context] = values;
					return route.Value;
				}
			}

			return null;
		}
	}
}
