using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;

using Newtonsoft.Json;

using Relativity.Kepler.Services;
using Relativity.Kepler.Transport;

namespace Relativity.Services.Proxy.RPC
{
	/// <summary>
	/// Turns a call on a service interface into one HTTP request: the verb from the method's Http* attribute, the
	/// path from the route prefixes of the service's module and interface and the method's route (a route starting
	/// with "~/" leaves the interface's prefix out), the route's {name} parts from the arguments of that name, the
	/// other arguments as a JSON object in the body (in the query for GET and DELETE). The JSON reply is the result;
	/// a reply that is no success is the service's fault, thrown as its exception.
	/// </summary>
	public abstract class KeplerRPCClient : IKeplerClient, IDisposable
	{
		private static readonly Regex RouteParameter = new Regex(@"\{\*?(?<name>[^}:]+)(:[^}]*)?\}");

		private readonly ProxySettings proxySettings;
		private readonly JsonSerializerSettings serializerSettings;
		private readonly HttpClient httpClient;

		protected KeplerRPCClient(ProxySettings proxySettings, JsonSerializerSettings serializerSettings)
		{
			this.proxySettings = proxySettings ?? throw new ArgumentNullException(nameof(proxySettings));
			this.serializerSettings = serializerSettings ?? new JsonSerializerSettings();
			this.httpClient = new HttpClient(new HttpClientHandler { UseDefaultCredentials = proxySettings.AuthHeader == null });
		}

		/// <summary>
		/// The value of the X-Kepler-Version header this client sends.
		/// </summary>
		protected abstract string GetXKepelrVersionHeaderValue();

		public async Task CallKeplerVoid(MethodInfo method, IDictionary<string, object> requestData)
		{
			await this.CallKeplerWithResult<NoKeplerResult>(method, requestData).ConfigureAwait(false);
		}

		public async Task<T> CallKeplerWithResult<T>(MethodInfo method, IDictionary<string, object> requestData)
		{
			CancellationToken token = requestData.Values.OfType<CancellationToken>().FirstOrDefault();
			using (HttpRequestMessage request = this.BuildRequest(method, requestData))
			{
				HttpResponseMessage response = await this.httpClient.SendAsync(request, HttpCompletionOption.ResponseHeadersRead, token).ConfigureAwait(false);
				if (typeof(T) == typeof(IKeplerStream) && response.IsSuccessStatusCode)
				{
					// A stream result is the reply's body itself, read by the caller and disposed with the stream.
					return (T)(object)new KeplerResponseStream(response);
				}

				using (response)
				{
					string body = response.Content == null ? string.Empty : await response.Content.ReadAsStringAsync().ConfigureAwait(false);
					if (!response.IsSuccessStatusCode)
					{
						ServiceExceptionWrapper fault = null;
						try
						{
							fault = JsonConvert.DeserializeObject<ServiceExceptionWrapper>(body);
						}
						catch (JsonException)
						{
						}

						if (string.IsNullOrEmpty(fault?.Message))
						{
							fault = new ServiceExceptionWrapper { ErrorType = fault?.ErrorType, Message = $"{(int)response.StatusCode} {response.ReasonPhrase}: {body}" };
						}

						throw ServiceExceptionWrapper.ToException(fault);
					}

					if (typeof(T) == typeof(NoKeplerResult) || string.IsNullOrWhiteSpace(body))
					{
						return default(T);
					}

					return JsonConvert.DeserializeObject<T>(body, this.serializerSettings);
				}
			}
		}

		public void Dispose()
		{
			this.httpClient.Dispose();
		}

		private HttpRequestMessage BuildRequest(MethodInfo method, IDictionary<string, object> requestData)
		{
			HttpMethod verb = GetVerb(method);
			var unused = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
			foreach (ParameterInfo parameter in method.GetParameters())
			{
				object value = requestData[parameter.Name];
				if (!(value is CancellationToken) && !IsProgress(parameter.ParameterType))
				{
					unused[parameter.Name] = value;
				}
			}

			string path = RouteParameter.Replace(GetRouteTemplate(method), match =>
			{
				string name = match.Groups["name"].Value;
				object value = unused[name];
				unused.Remove(name);
				return Uri.EscapeDataString(Convert.ToString(value, CultureInfo.InvariantCulture));
			});

			HttpContent content = null;
			if (verb == HttpMethod.Get || verb == HttpMethod.Delete)
			{
				if (unused.Count > 0)
				{
					path += "?" + string.Join("&", unused.Select(pair => Uri.EscapeDataString(pair.Key) + "=" + Uri.EscapeDataString(Convert.ToString(pair.Value, CultureInfo.InvariantCulture))));
				}
			}
			else
			{
				content = new StringContent(JsonConvert.SerializeObject(unused, this.serializerSettings), Encoding.UTF8, "application/json");
			}

			string baseAddress = this.proxySettings.BaseAddress.ToString();
			var request = new HttpRequestMessage(verb, new Uri(new Uri(baseAddress.EndsWith("/") ? baseAddress : baseAddress + "/"), path)) { Content = content };
			if (this.proxySettings.AuthHeader != null)
			{
				request.Headers.TryAddWithoutValidation("Authorization", this.proxySettings.AuthHeader);
			}

			request.Headers.Add("X-CSRF-Header", "-");
			request.Headers.Add("X-Kepler-Version", this.GetXKepelrVersionHeaderValue());
			request.Headers.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));
			if (!string.IsNullOrEmpty(this.proxySettings.CurrentCulture?.Name))
			{
				request.Headers.AcceptLanguage.Add(new StringWithQualityHeaderValue(this.proxySettings.CurrentCulture.Name));
			}

			return request;
		}

		private static HttpMethod GetVerb(MethodInfo method)
		{
			if (method.IsDefined(typeof(HttpGetAttribute)))
			{
				return HttpMethod.Get;
			}

			if (method.IsDefined(typeof(HttpPutAttribute)))
			{
				return HttpMethod.Put;
			}

			if (method.IsDefined(typeof(HttpDeleteAttribute)))
			{
				return HttpMethod.Delete;
			}

			if (method.IsDefined(typeof(HttpPatchAttribute)))
			{
				return new HttpMethod("PATCH");
			}

			return HttpMethod.Post;
		}

		/// <summary>
		/// Module prefix (with the namespace's version where either prefix asks for it), the interface's prefix and
		/// the method's route, joined by slashes.
		/// </summary>
		private static string GetRouteTemplate(MethodInfo method)
		{
			Type service = method.DeclaringType;
			string rootNamespace = NamespaceHelper.GetServiceRootNamespace(service.Namespace);
			RoutePrefixAttribute modulePrefix = service.Assembly.GetTypes()
				.Where(type => type.IsInterface && type.Namespace == rootNamespace && type.Name.EndsWith("Module", StringComparison.InvariantCultureIgnoreCase))
				.Select(type => type.GetCustomAttribute<RoutePrefixAttribute>())
				.FirstOrDefault(prefix => prefix != null);
			RoutePrefixAttribute servicePrefix = service.GetCustomAttribute<RoutePrefixAttribute>();
			string route = method.GetCustomAttribute<RouteAttribute>()?.Template ?? method.Name;

			var segments = new List<string> { modulePrefix?.Prefix };
			if (modulePrefix?.Versioning == VersioningStrategy.Namespace || servicePrefix?.Versioning == VersioningStrategy.Namespace)
			{
				segments.Add(NamespaceHelper.GetServiceVersion(service.Namespace));
			}

			if (route.StartsWith("~/"))
			{
				route = route.Substring(2);
			}
			else
			{
				segments.Add(servicePrefix?.Prefix);
			}

			segments.Add(route);
			return string.Join("/", segments.Where(segment => !string.IsNullOrEmpty(segment)).Select(segment => segment.Trim('/')));
		}

		private static bool IsProgress(Type type)
		{
			return (type.IsGenericType && type.GetGenericTypeDefinition() == typeof(IProgress<>))
				|| type.GetInterfaces().Any(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IProgress<>));
		}
	}
}
