/*
 * Passes proxy and serializer settings unchanged to the base RPC client and overrides
 * GetXKepelrVersionHeaderValue to return "1.0".
 */
using Newtonsoft.Json;

namespace Relativity.Services.Proxy.RPC
{
	public class KeplerRPCClientV1 : KeplerRPCClient
	{
		public KeplerRPCClientV1(ProxySettings proxySettings, JsonSerializerSettings serializerSettings)
			: base(proxySettings, serializerSettings)
		{

		}

		protected override string GetXKepelrVersionHeaderValue()
		{
			return "1.0";
		}
	}
}
