using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Backend.Tests.Part021.Things;
using Backend.Tests.Part021.Things.V1;
using Newtonsoft.Json.Linq;
using Relativity.Kepler.Services;
using Relativity.Services.Exceptions;
using Relativity.Services.Interfaces.InstanceSetting;
using Relativity.Services.Interfaces.InstanceSetting.Model;
using Relativity.Services.ServiceProxy;
using ServerStandIn;
using Xunit;

namespace Backend.Tests.Part021
{
	public class ServiceProxyTests : IDisposable
	{
		private readonly string folder = Path.Combine(Path.GetTempPath(), "i13-" + Guid.NewGuid().ToString("N"));
		private readonly StandInServer server;

		public ServiceProxyTests()
		{
			this.server = StandInFixture.Start(this.folder);
		}

		public void Dispose()
		{
			StandInFixture.Stop(this.server);
			Directory.Delete(this.folder, true);
		}

		[Fact]
		public async Task S1_ProxyCallsTheServiceThroughTheStandIn()
		{
			var factory = new ServiceFactory(new ServiceFactorySettings(new Uri(this.server.BaseAddress, "/relativity.rest/api/"), new UsernamePasswordCredentials("ann", "secret")));
			using (IInstanceSettingManager manager = factory.CreateProxy<IInstanceSettingManager>())
			{
				int id = await manager.CreateAsync(-1, new InstanceSettingRequest { Section = "Transfer", Name = "Retries", ValueType = InstanceSettingValueTypeEnum.PositiveInteger32, Value = "5" });
				InstanceSettingResponse read = await manager.ReadAsync(-1, id);
				await manager.UpdateAsync(-1, new InstanceSettingRequest { ArtifactID = id, Section = "Transfer", Name = "Retries", Value = "7" }, read.LastModifiedOn);

				Assert.Equal(("Retries", "5", InstanceSettingValueTypeEnum.PositiveInteger32, "ann"), (read.Name, read.Value, read.ValueType, read.CreatedBy.Name));
				Assert.Equal("7", (await manager.ReadAsync(-1, id)).Value);
				await Assert.ThrowsAsync<ConflictException>(() => manager.UpdateAsync(-1, new InstanceSettingRequest { ArtifactID = id, Section = "Transfer", Name = "Retries", Value = "8" }, read.LastModifiedOn));
				await Assert.ThrowsAsync<ValidationException>(() => manager.ReadAsync(-1, id + 1));
			}
		}

		[Fact]
		public async Task RouteVerbArgumentsResultAndVersionHeader_ComeFromTheInterface()
		{
			string seen = null;
			this.server.Map("GET", "/api/Things.Module/v1/things/{thingID}/{name}", context =>
			{
				seen = $"{StandInServer.RouteValue(context, "thingID")} {StandInServer.RouteValue(context, "name")} {context.Request.Url.Query} {context.Request.Headers["X-Kepler-Version"]} {context.Request.Headers["Authorization"]}";
				StandInServer.ReplyJson(context, new Thing { Name = "found", Size = 3 });
			});
			this.server.Map("POST", "/api/Things.Module/v1/other/{thingID}", context =>
			{
				JObject body = JObject.Parse(StandInServer.ReadBody(context));
				StandInServer.ReplyJson(context, (int)body["thing"]["Size"] * int.Parse(StandInServer.RouteValue(context, "thingID")));
			});
			var factory = new ServiceFactory(new ServiceFactorySettings(new Uri(this.server.BaseAddress, "/api"), new UsernamePasswordCredentials("ann", "pw")));
			using (IThingService service = factory.CreateProxy<IThingService>())
			{
				Thing thing = await service.GetAsync(5, "a b", 10);
				int product = await service.PostAsync(4, new Thing { Size = 6 });

				Assert.Equal("5 a b ?limit=10 1.0 Basic YW5uOnB3", seen);
				Assert.Equal(("found", 3), (thing.Name, thing.Size));
				Assert.Equal(24, product);
			}
		}

		[Fact]
		public async Task S2_CallWithProgress_GoesThroughTheHubAndBringsProgressResultOrFault()
		{
			this.server.MapHub("Backend.Tests.Part021.Things.V1.IThingsModule/Thing Service", "CountAsync", call =>
			{
				int upTo = (int)call.Arguments[0];
				if (upTo < 0)
				{
					throw new ValidationException("negative");
				}

				Enumerable.Range(1, upTo).ToList().ForEach(i => call.Report(i));
				return Enumerable.Range(1, upTo).Sum();
			});
			var progress = new Reports();
			var factory = new ServiceFactory(new ServiceFactorySettings(new Uri(this.server.BaseAddress, "/relativity.rest/api/"), new UsernamePasswordCredentials("ann", "pw")));
			using (IThingService service = factory.CreateProxy<IThingService>())
			{
				Assert.Equal(6, await service.CountAsync(3, progress));
				Assert.Equal(new[] { 1, 2, 3 }, progress.Seen);
				Assert.Equal("negative", (await Assert.ThrowsAsync<ValidationException>(() => service.CountAsync(-1, progress))).Message);
			}
		}

		[Fact]
		public async Task Faults_OfUnknownTypeOrWithoutBody_AreServiceExceptions()
		{
			this.server.Map("GET", "/api/Things.Module/v1/things/{thingID}/{name}", context => StandInServer.Reply(context, 403, "{\"Message\":\"no\",\"ErrorType\":\"Nowhere.NoSuchException\"}"));
			this.server.Map("POST", "/api/Things.Module/v1/other/{thingID}", context => StandInServer.Reply(context, 502, string.Empty));
			var factory = new ServiceFactory(new ServiceFactorySettings(new Uri(this.server.BaseAddress, "/api/"), new UsernamePasswordCredentials("ann", "pw")));
			using (IThingService service = factory.CreateProxy<IThingService>())
			{
				Assert.Equal("no", (await Assert.ThrowsAsync<ServiceException>(() => service.GetAsync(1, "x", 0))).Message);
				Assert.StartsWith("502", (await Assert.ThrowsAsync<ServiceException>(() => service.PostAsync(1, new Thing()))).Message);
			}
		}
	}
}

namespace Backend.Tests.Part021.Things
{
	[RoutePrefix("Things.Module", VersioningStrategy.Namespace)]
	public interface IThingsModule
	{
	}

	public class Thing
	{
		public string Name { get; set; }

		public int Size { get; set; }
	}
}

namespace Backend.Tests.Part021.Things.V1
{
	[WebService("Thing Service")]
	[RoutePrefix("things")]
	public interface IThingService : IDisposable
	{
		[HttpGet]
		[Route("{thingID:int}/{name}")]
		Task<Thing> GetAsync(int thingID, string name, int limit);

		[HttpPost]
		[Route("~/other/{thingID:int}")]
		Task<int> PostAsync(int thingID, Thing thing);

		[HttpPost]
		Task<int> CountAsync(int upTo, IProgress<int> progress);
	}

	public class Reports : IProgress<int>
	{
		public List<int> Seen { get; } = new List<int>();

		public void Report(int value)
		{
			this.Seen.Add(value);
		}
	}
}
