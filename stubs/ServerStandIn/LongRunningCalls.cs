// Stand-in for the server's SignalR host of long-running calls: the served SignalR server self-hosted over OWIN's
// HttpListener host at <restPath>signalr, open to the users of instance.json (the connection's basic Authorization
// header; else 401, as the other areas answer). Any hub name is taken (the server's own hub manager stands in for
// SignalR's, which refuses the dotted names the client builds, "{namespace}.{module}/{service}"); a call on it goes to the handler each area maps with
// MapHub(hub, method, handler), run after the call has its ticket; the handler's progress, result or fault go back to
// the caller as onProgress, onResult and onError. "{method}_Cancel" with the ticket cancels the call.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.AspNet.SignalR;
using Microsoft.AspNet.SignalR.Hubs;
using Microsoft.AspNet.SignalR.Infrastructure;
using Microsoft.AspNet.SignalR.Json;
using Microsoft.Owin;
using Microsoft.Owin.Hosting;
using Newtonsoft.Json.Linq;
using Owin;

namespace ServerStandIn
{
	/// <summary>
	/// One long-running call as its handler sees it.
	/// </summary>
	public class LongRunningCall
	{
		internal Action<object> Reporter { get; set; }

		/// <summary>
		/// The call's arguments, the options that end them left out.
		/// </summary>
		public JToken[] Arguments { get; internal set; }

		public CancellationToken Cancellation { get; internal set; }

		/// <summary>
		/// The Authorization header of the caller's connection.
		/// </summary>
		public string Authorization { get; internal set; }

		public void Report(object progress)
		{
			this.Reporter(progress);
		}
	}

	public partial class StandInServer : IHubManager
	{
		private const string RestPath = "/relativity.rest/api/";

		private readonly Dictionary<string, Func<LongRunningCall, object>> hubMethods =
			new Dictionary<string, Func<LongRunningCall, object>>(StringComparer.OrdinalIgnoreCase);
		private readonly ConcurrentDictionary<Guid, CancellationTokenSource> runningCalls = new ConcurrentDictionary<Guid, CancellationTokenSource>();
		private IDisposable signalR;
		private IConnectionManager connections;

		private void MapHub(string hubName, string method, Func<LongRunningCall, object> handler)
		{
			this.hubMethods[hubName + "." + method] = handler;
		}

		private void StartSignalR()
		{
			var resolver = new DefaultDependencyResolver();
			resolver.Register(typeof(IHubManager), () => this);
			this.connections = resolver.Resolve<IConnectionManager>();
			this.signalR = WebApp.Start(new StartOptions($"http://localhost:{this.Port}{RestPath}signalr/"), app => app
				.Use((context, next) => InstanceData.Load(this.DataFolder).Authenticate(context.Request.Headers["Authorization"]) != null ? next() : Refuse(context))
				.RunSignalR(new HubConfiguration { Resolver = resolver }));
		}

		private static Task Refuse(IOwinContext context)
		{
			context.Response.StatusCode = 401;
			context.Response.ContentType = "application/json";
			return context.Response.WriteAsync("{\"Message\":\"Invalid credentials.\"}");
		}

		HubDescriptor IHubManager.GetHub(string hubName)
		{
			return new HubDescriptor { Name = hubName, NameSpecified = true, HubType = typeof(StandInHub) };
		}

		IEnumerable<HubDescriptor> IHubManager.GetHubs(Func<HubDescriptor, bool> predicate)
		{
			return Enumerable.Empty<HubDescriptor>();
		}

		IEnumerable<MethodDescriptor> IHubManager.GetHubMethods(string hubName, Func<MethodDescriptor, bool> predicate)
		{
			return Enumerable.Empty<MethodDescriptor>();
		}

		IHub IHubManager.ResolveHub(string hubName)
		{
			return new StandInHub();
		}

		IEnumerable<IHub> IHubManager.ResolveHubs()
		{
			return Enumerable.Empty<IHub>();
		}

		MethodDescriptor IHubManager.GetHubMethod(string hubName, string method, IList<IJsonValue> parameters)
		{
			bool cancel = method.EndsWith("_Cancel", StringComparison.OrdinalIgnoreCase);
			if (!cancel && !this.hubMethods.ContainsKey(hubName + "." + method))
			{
				return null;
			}

			HubDescriptor hub = ((IHubManager)this).GetHub(hubName);
			return new MethodDescriptor
			{
				Name = method,
				Hub = hub,
				ReturnType = typeof(object),
				Attributes = new Attribute[0],
				Parameters = parameters.Select((parameter, i) => new ParameterDescriptor { Name = "p" + i, ParameterType = typeof(JToken) }).ToList(),
				Invoker = cancel
					? (Func<IHub, object[], object>)((h, args) => this.Cancel((JToken)args[0]))
					: (h, args) => this.Run(hubName, ((Hub)h).Context, this.hubMethods[hubName + "." + method], args.Cast<JToken>().ToArray()),
			};
		}

		/// <summary>
		/// Gives the call its ticket at once and runs the handler after.
		/// </summary>
		private object Run(string hubName, HubCallerContext context, Func<LongRunningCall, object> handler, JToken[] args)
		{
			var ticket = new JObject { ["RequestId"] = args.Last()["RequestId"] };
			var cancellation = new CancellationTokenSource();
			this.runningCalls[(Guid)ticket["RequestId"]] = cancellation;
			IClientProxy caller = this.connections.GetHubContext(hubName).Clients.Client(context.ConnectionId);
			var call = new LongRunningCall
			{
				Arguments = args.Take(args.Length - 1).ToArray(),
				Cancellation = cancellation.Token,
				Authorization = context.Request.Headers["Authorization"],
				Reporter = progress => caller.Invoke("onProgress", new { Ticket = ticket, Message = progress }).Wait(),
			};
			Task.Run(() =>
			{
				try
				{
					object result = handler(call);
					caller.Invoke("onResult", new { Ticket = ticket, Result = result });
				}
				catch (Exception exception)
				{
					Console.WriteLine(exception);
					caller.Invoke("onError", new { Ticket = ticket, Error = new { Message = exception.Message, ErrorType = exception.GetType().FullName } });
				}
				finally
				{
					this.runningCalls.TryRemove((Guid)ticket["RequestId"], out _);
				}
			});
			return ticket;
		}

		private object Cancel(JToken ticket)
		{
			if (this.runningCalls.TryGetValue((Guid)ticket["RequestId"], out var cancellation))
			{
				cancellation.Cancel();
			}

			return new JObject();
		}

		/// <summary>
		/// The hub every long-running call is made on; its methods come from MapHub.
		/// </summary>
		public class StandInHub : Hub
		{
		}
	}
}
