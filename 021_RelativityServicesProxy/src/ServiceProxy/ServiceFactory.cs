using System;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Text;
using System.Threading.Tasks;

using Newtonsoft.Json;

using Relativity.Services.Proxy;
using Relativity.Services.Proxy.LRP;
using Relativity.Services.Proxy.RPC;

namespace Relativity.Services.ServiceProxy
{
	/// <summary>
	/// Creates proxies for service interfaces.
	/// </summary>
	public class ServiceFactory
	{
		public ServiceFactory(ServiceFactorySettings settings)
		{
			this.Settings = settings ?? throw new ArgumentNullException(nameof(settings));
		}

		public ServiceFactorySettings Settings { get; }

		/// <summary>
		/// A proxy whose calls go to the server at the settings' REST address: through the long-running-call client
		/// for a method taking a progress argument, else through the RPC client. Disposing it disposes both.
		/// </summary>
		public T CreateProxy<T>()
			where T : IDisposable
		{
			var proxySettings = new ProxySettings
			{
				BaseAddress = this.Settings.RelativityRestUri,
				AuthHeader = GetAuthHeader(this.Settings.Credentials),
				CurrentCulture = System.Globalization.CultureInfo.CurrentUICulture,
			};
			var serializerSettings = new JsonSerializerSettings();
			return (T)new KeplerProxy(typeof(T), new KeplerRPCClientV1(proxySettings, serializerSettings), new KeplerLRPClientV1(proxySettings, serializerSettings)).GetTransparentProxy();
		}

		private static string GetAuthHeader(Credentials credentials)
		{
			if (credentials is UsernamePasswordCredentials basic)
			{
				return "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(basic.Username + ":" + basic.Password));
			}

			// Integrated authentication sends no header: the client logs on as the process's Windows identity.
			return null;
		}

		/// <summary>
		/// Hands each call on the service interface to a Kepler client, its arguments keyed by parameter name.
		/// </summary>
		private sealed class KeplerProxy : RealProxy
		{
			private static readonly MethodInfo CallWithResult = typeof(IKeplerClient).GetMethod(nameof(IKeplerClient.CallKeplerWithResult));

			private readonly KeplerRPCClient rpcClient;
			private readonly KeplerLRPClientV1 lrpClient;

			public KeplerProxy(Type serviceType, KeplerRPCClient rpcClient, KeplerLRPClientV1 lrpClient)
				: base(serviceType)
			{
				this.rpcClient = rpcClient;
				this.lrpClient = lrpClient;
			}

			public override IMessage Invoke(IMessage msg)
			{
				var call = (IMethodCallMessage)msg;
				var method = (MethodInfo)call.MethodBase;
				try
				{
					if (method.DeclaringType == typeof(IDisposable))
					{
						this.rpcClient.Dispose();
						this.lrpClient.Dispose();
						return new ReturnMessage(null, null, 0, call.LogicalCallContext, call);
					}

					ParameterInfo[] parameters = method.GetParameters();
					var requestData = parameters.ToDictionary(parameter => parameter.Name, parameter => call.Args[parameter.Position]);
					IKeplerClient client = parameters.Any(parameter => parameter.ParameterType.IsGenericType && parameter.ParameterType.GetGenericTypeDefinition() == typeof(IProgress<>))
						? (IKeplerClient)this.lrpClient
						: this.rpcClient;
					Type resultType = method.GetMethodTaskInnerReturnType();
					object task = resultType == typeof(Task)
						? client.CallKeplerVoid(method, requestData)
						: CallWithResult.MakeGenericMethod(resultType).Invoke(client, new object[] { method, requestData });
					return new ReturnMessage(task, null, 0, call.LogicalCallContext, call);
				}
				catch (TargetInvocationException exception)
				{
					return new ReturnMessage(exception.InnerException, call);
				}
				catch (Exception exception)
				{
					return new ReturnMessage(exception, call);
				}
			}
		}
	}

	/// <summary>
	/// Where a service factory sends its calls, and with which credentials.
	/// </summary>
	public class ServiceFactorySettings
	{
		public ServiceFactorySettings(Uri relativityRestUri, Credentials credentials)
		{
			this.RelativityRestUri = relativityRestUri;
			this.Credentials = credentials;
		}

		public Credentials Credentials { get; }

		public Uri RelativityRestUri { get; }
	}
}
