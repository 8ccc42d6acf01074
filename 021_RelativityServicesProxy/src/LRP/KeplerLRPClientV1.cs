using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Threading;
using System.Threading.Tasks;
using System.Threading.Tasks.Dataflow;

using Microsoft.AspNet.SignalR.Client;

using Newtonsoft.Json;

using Relativity.Kepler.Services;
using Relativity.Services.Exceptions;
using Relativity.Services.Proxy.Async;

namespace Relativity.Services.Proxy.LRP
{
	public class KeplerLRPClientV1 : IKeplerClient, IDisposable
	{
		#region Fields

		private ProxySettings _proxySettings;
		private JsonSerializerSettings _serialiserSettings;
		private bool _isDisposed;

		#endregion Fields

		#region Constructors and destructors

		public KeplerLRPClientV1(ProxySettings proxySettings, JsonSerializerSettings serializerSettings)
		{
			this._proxySettings = proxySettings;
			this._serialiserSettings = serializerSettings;
		}

		#endregion Constructors and destructors

		#region Methods

		public async Task CallKeplerVoid(MethodInfo method, IDictionary<string, object> requestData)
		{
			await this.CallKeplerWithResult<NoKeplerResult>(method, requestData).ConfigureAwait(false);
		}

		public Task<T> CallKeplerWithResult<T>(MethodInfo method, IDictionary<string, object> requestData)
		{
			// Builds arguments in the method's declared parameter order; requestData must hold a
			// key for every parameter name, or the indexer throws KeyNotFoundException.
			object[] batchArray = method.GetParameters().Select(x => requestData[x.Name]).ToArray();
			CancellationToken? cancellationArgument = this.GetCancellationToken(batchArray);
			object progressArgument = this.GetProgressArgument(method, batchArray);
			// The progress object and any CancellationToken are sent separately through
			// LRPOptions, so they are left out of the arguments sent to the hub.
			int progressIndex = Array.FindIndex(method.GetParameters(), p => IsProgressType(p.ParameterType));
			object[] mainArgs = batchArray.Where((x, i) => i != progressIndex && !(x is CancellationToken)).ToArray();
			return this.CallKepler<T>(method, mainArgs, progressArgument, cancellationArgument);
		}

		private async Task<T> CallKepler<T>(MethodInfo method, object[] mainArgs, object progress, CancellationToken? cancel)
		{
			string hubName = BuildHubName(method);
			// With no progress object, object is used as the type argument so the generic method
			// below can still be closed; progress itself stays null.
			Type progressType = progress == null ? typeof(object) : this.GetProgressType(progress);

			Type returnTaskType = method.GetMethodTaskInnerReturnType();

			// A plain Task return has no inner type, so NoKeplerResult stands in and the generic
			// method gets a concrete type argument.
			if (returnTaskType == typeof(Task))
			{
				returnTaskType = typeof(NoKeplerResult);
			}

			// Order must match the parameters of ExecuteLRPCallWithReturnType: hub name, method
			// name, token, progress, main arguments.
			object[] callInstance = { hubName, method.Name, cancel, progress, mainArgs };

			try
			{
				// Found by name with Single, so adding an overload with this name makes this throw
				// InvalidOperationException.
				MethodInfo taskThatReturnsMethod =
					typeof(KeplerLRPClientV1).GetMethods(BindingFlags.Instance | BindingFlags.NonPublic).Single(
						x => x.Name == nameof(this.ExecuteLRPCallWithReturnType));
				MethodInfo genericTaskThatReturnsMethod =
					taskThatReturnsMethod.MakeGenericMethod(returnTaskType, progressType);

				// The cast holds only when T equals returnTaskType; CallKeplerVoid passes
				// NoKeplerResult, which matches the mapping for a plain Task.
				T result = await ((Task<T>)genericTaskThatReturnsMethod.Invoke(this, callInstance)).ConfigureAwait(false);
				return result;
			}
			catch (TargetInvocationException ex)
			{
				// Invoke wraps synchronous throws in TargetInvocationException; rethrowing the
				// inner exception this way keeps its original stack trace. The return below only
				// satisfies the compiler.
				ExceptionDispatchInfo.Capture(ex.InnerException).Throw();
				return default(T);
			}
		}

		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Holds no unmanaged state; only the flag is set.
		/// </summary>
		protected void Dispose(Boolean isDisposing)
		{
			if (this._isDisposed)
			{
				return;
			}

			// nothing to do
			this._isDisposed = true;
		}

		private object GetProgressArgument(MethodInfo methodTarget, object[] args)
		{
			if (args == null || !args.Any())
			{
				return null;
			}

			object result = null;
			ParameterInfo[] paramInfos = methodTarget.GetParameters();
			ParameterInfo foundProgressParam = paramInfos.FirstOrDefault(p => IsProgressType(p.ParameterType));

			if (foundProgressParam != null)
			{
				int index = Array.IndexOf(paramInfos, foundProgressParam);
				result = args[index];
			}

			return result;
		}

		private static bool IsProgressType(Type t)
		{
			// An interface's GetInterfaces does not include itself, so a parameter declared as
			// IProgress<int> is matched directly. Concrete types such as Progress<int> are matched
			// through their interfaces.
			if (t.IsInterface)
			{
				return t.IsGenericType && t.GetGenericTypeDefinition() == typeof(IProgress<>);
			}

			return t.GetInterfaces().Any(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IProgress<>));
		}

		/// <summary>
		/// Extracts a CancellationToken from an array of parameters, if one is present.
		/// If not present, returns null.
		/// </summary>
		/// <param name="parameters">An array of parameters to search within.</param>
		/// <returns></returns>
		private CancellationToken? GetCancellationToken(object[] parameters)
		{
			CancellationToken? cancel = null;
			if (parameters != null && parameters.Any())
			{
				// The boxed token is cast to the nullable type; when no token is present
				// FirstOrDefault gives null, so the result stays null.
				cancel = (CancellationToken?)parameters.Where(p => (p is CancellationToken)).FirstOrDefault();
			}

			return cancel;
		}

		/// <summary>
		/// Returns the base Uri for the SignalR-hosted services, based on the base address
		/// specified in the proxy settings.
		/// </summary>
		/// <returns><see cref="Uri"/></returns>
		private Uri BuildSignalRBaseUri()
		{
			var serviceUrl = this._proxySettings.BaseAddress.ToString();
			// Without the trailing slash, the relative fragment replaces the last path segment:
			// base /a/b gives /a/signalr, while /a/b/ gives /a/b/signalr.
			if (!serviceUrl.EndsWith("/"))
			{
				serviceUrl += "/";
			}

			var serviceBaseUri = new Uri(serviceUrl);
			var signalRBase = this.GetSignalRUriFragment();
			var fullSignalRUri = new Uri(serviceBaseUri, signalRBase);
			return fullSignalRUri;
		}

		/// <summary>
		/// Returns the base path for SignalR services. This can be overridden in child classes.
		/// </summary>
		/// <returns>A string representation of the base path.</returns>
		protected virtual string GetSignalRUriFragment() { return "signalr"; }

		/// <summary>
		/// Builds the base name of the SignalR service from an instance of method info.
		/// </summary>
		/// <param name="method">Instance of <see cref="MethodInfo"/> representing the method.</param>
		/// <returns>The friendly name of the SignalR-hosted service, as a string.</returns>
		private string BuildHubName(MethodInfo method)
		{
			Type typewMethod = method.DeclaringType;
			var webServiceAttribute = typewMethod.GetCustomAttribute<WebServiceAttribute>(true);

			string serviceTypeNameSpaceAbsentVersion = NamespaceHelper.GetServiceRootNamespace(typewMethod.Namespace);
			// Exactly one interface ending in Module must exist in the root namespace. None raises
			// ServiceException below; more than one makes SingleOrDefault throw
			// InvalidOperationException.
			Type moduleContract = typewMethod.Assembly.GetTypes()
				.Where(
					assemblyType =>
						assemblyType.IsInterface && assemblyType.Namespace != null
						&& (assemblyType.Namespace.Equals(serviceTypeNameSpaceAbsentVersion)
						&& assemblyType.Name.EndsWith("Module", StringComparison.InvariantCultureIgnoreCase)))
				.SingleOrDefault();

			if (moduleContract == null)
			{
				throw new ServiceException($"Could not find the corresponding module for {typewMethod.FullName}.");
			}

			string containerName = moduleContract.Name;
			// Hub name format is "{declaring namespace}.{module interface name}/{web service
			// name}".
			string hubName = $"{typewMethod.Namespace}.{containerName}/{webServiceAttribute.Name}";
			return hubName;
		}

		private Type GetProgressType(object progress)
		{
			// The progress object must implement IProgress<>, or First throws; if it implements
			// several, the first one listed is used.
			return progress.GetType()
				.GetInterfaces()
				.First(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IProgress<>))
				.GenericTypeArguments.First();
		}

		/// <summary>
		/// Executes a service call using SignalR, with optional support for progress reporting.
		/// </summary>
		/// <typeparam name="TReturnType">The return type of the service call.</typeparam>
		/// <typeparam name="TProgressType">The progress reporting type, if any.</typeparam>
		/// <param name="hubName">The fully qualified name of the SignalR hub.</param>
		/// <param name="methodName">The method to execute, as a string.</param>
		/// <param name="cancel">A cancellation token that will be supplied to the remote method.</param>
		/// <param name="progress">An optional progress object for progress reporting.</param>
		/// <param name="mainParams">A collection of method parameters, default is an empty collection.</param>
		/// <returns>A response of type TReturnType.</returns>
		private async Task<TReturnType> ExecuteLRPCallWithReturnType<TReturnType, TProgressType>(string hubName, string methodName, CancellationToken? cancel, IProgress<TProgressType> progress, object[] mainParams)
		{
			TReturnType result = default(TReturnType);

			WriteOnceBlock<ResultResponse<TReturnType>> resultSignal = null;
			WriteOnceBlock<ErrorResponse> errorSignal = null;

			// A linked source lets the caller's token also cancel both signal blocks; without a
			// token a private source is used, which the finally block still cancels.
			Func<CancellationTokenSource> createSignalCTS = () => cancel.HasValue
				? CancellationTokenSource.CreateLinkedTokenSource(cancel.Value)
					: new CancellationTokenSource();
			Uri signalRUri = this.BuildSignalRBaseUri();

			// Caution: need to be careful with disposal and make sure it is done in the proper order
			// to avoid deadlocking when using HttClients
			// Signalling variables
			using (var signalCts = createSignalCTS())
			{
				// Create the signalR proxy
				using (var hubConn = new HubConnection(signalRUri.ToString(), false))
				{
					try
					{

						hubConn.JsonSerializer = JsonSerializer.Create(this._serialiserSettings);
						hubConn.Error += ex =>
                        {
                            Console.WriteLine("Erorr = " + ex.ToString());
                        };

						// Both blocks exist before the handlers are registered and the connection
						// starts, so callbacks always have a target. A WriteOnceBlock keeps only
						// the first message and declines later ones.
						resultSignal = this.CreateSignalBlock<ResultResponse<TReturnType>>(signalCts.Token);
						errorSignal = this.CreateSignalBlock<ErrorResponse>(signalCts.Token);

						// Add the authentication header
						hubConn.Headers.Add("Authorization", this._proxySettings.AuthHeader);
						hubConn.Headers.Add("X-CSRF-Header", string.Empty);
						if (this._proxySettings.CurrentCulture != null)
						{
							hubConn.Headers.Add("Accept-Language", this._proxySettings.CurrentCulture.Name);
						}

						// Create a proxy to hub the named request type.
						IHubProxy hubProxy = hubConn.CreateHubProxy(hubName);


						//Handle progress.
						if (progress != null)
						{
							hubProxy.On<ProgressResponse<TProgressType>>("onProgress", response => progress.Report(response.Message));
						}

						// Watch for signal to result
						if (typeof(TReturnType) == typeof(NoKeplerResult))
						{
							// For calls without a result the payload is read as object and
							// discarded; only the ticket is carried forward.
							hubProxy.On<ResultResponse<object>>(
								"onResult",
								(r) =>
								{
									resultSignal.Post(
										new ResultResponse<TReturnType>
										{
											Result = default(TReturnType),
											Ticket = r.Ticket
										});
								});
						}
						else
						{
							hubProxy.On<ResultResponse<TReturnType>>("onResult", (r) => resultSignal.Post(r));
						}


						// Watch for signal to error
						hubProxy.On<ErrorResponse>("onError", (errResponse) => errorSignal.Post(errResponse));


						try
						{
							// If the token is cancelled before the connection starts, Wait throws
							// OperationCanceledException.
							hubConn.Start().Wait(signalCts.Token);
						}
						catch (Exception)
						{
							throw;
						}

						// this is the last argument and will set up SignalR
						LRPOptions lrpOptions = new LRPOptions { RequestId = Guid.NewGuid(), UseProgress = progress != null, UseCancellation = cancel.HasValue };

						List<object> lrpParams = mainParams.ToList();
						lrpParams.Add(lrpOptions);

						object[] actualParams = lrpParams.ToArray();

						// Call the task
						LRPTicket ticket = await (hubProxy.Invoke<LRPTicket>(methodName, actualParams)).ConfigureAwait(false);

						// Listen to the task condition that happens first
						Task winner = await Task.WhenAny(resultSignal.Completion, errorSignal.Completion).ConfigureAwait(false);

						// Handle cancellation return
						if (signalCts.Token.IsCancellationRequested)
						{
							CancellationResponse cancelResponse = await (hubProxy.Invoke<CancellationResponse>($"{methodName}_Cancel", ticket)).ConfigureAwait(false);
							return default(TReturnType);
						}

						// Handle error
						if (winner == errorSignal.Completion)
						{
							// throw immediately to bypass thread join code
							throw ServiceExceptionWrapper.ToException(errorSignal.Receive().Error);
						}
						else
						{
							// grab the value
							ResultResponse<TReturnType> rawResult = resultSignal.Receive();
							result = rawResult.Result;
						}
					}
					finally
					{
						try
						{
							// Cancel the cancel signaler to avoid this thread blocking forever
							signalCts.Cancel();

							// we must wait for the response from the server to complete before cleaning up
							Task.WaitAll(resultSignal.Completion, errorSignal.Completion);
						}
						catch (AggregateException ex)
						{
							// Cancelled completions are expected after Cancel and are swallowed;
							// any other inner exception makes Handle rethrow.
							ex.Handle(ce => ce is OperationCanceledException);
						}
					}

					return result;
				}
			}
		}

		/// <summary>
		/// Helper function to create a class that will block until it receives a signal.
		/// Used by the SignalR class for internal signalling that does not map easly onto RX
		/// </summary>
		/// <typeparam name="T">The underlying data type the blocker will carry on signal.</typeparam>
		/// <param name="cancel">Whether to cancel the call.</param>
		/// <returns>Instance of <see cref="WriteOnceBlock{T}"/>.</returns>
		private WriteOnceBlock<T> CreateSignalBlock<T>(CancellationToken cancel)
		{
			// Identity cloning, so every Receive returns the same posted instance.
			Func<T, T> copy = val => val;
			return new WriteOnceBlock<T>(copy, new DataflowBlockOptions
			{
				CancellationToken = cancel
			});
		}

		#endregion Methods
	}
}
