/*
 * Drives Relativity service proxies built by ServiceFactory against a local server that each test
 * starts over a fresh temp folder holding one workspace. Each test builds a factory with Factory,
 * which points the REST API root at the server and signs in with a fixed user and the given
 * password. It then calls the instance-setting or choice manager and checks both the data
 * round-trips and the exceptions the server's replies turn into. Dispose stops the server before
 * deleting the folder it reads.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Services.DataContracts.DTOs;
using Relativity.Services.Exceptions;
using Relativity.Services.Interfaces.Choice;
using Relativity.Services.Interfaces.Choice.Models;
using Relativity.Services.Interfaces.InstanceSetting;
using Relativity.Services.Interfaces.InstanceSetting.Model;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.ServiceProxy;
using ServerStandIn;
using Xunit;

namespace Backend.Tests.RelativityServicesProxy
{
	public class ServiceProxyTests : IDisposable
	{
		/// <summary>
		/// The only workspace in the server's data, so choice calls must name it.
		/// </summary>
		private const int WorkspaceId = 1017;

		private readonly string folder = Path.Combine(Path.GetTempPath(), "proxy-" + Guid.NewGuid().ToString("N"));
		private readonly StandInServer server;

		public ServiceProxyTests()
		{
			this.server = StandInFixture.Start(this.folder, StandInFixture.OneWorkspace(WorkspaceId, "Choices"));
		}

		public void Dispose()
		{
			StandInFixture.Stop(this.server);
			Directory.Delete(this.folder, true);
		}

		[Fact]
		public async Task S1_ProxyCallsTheServiceThroughTheStandIn_AndARefusedPasswordIsTheServersFault()
		{
			// The two proxies differ only in password, so the refused one isolates the credential
			// failure.
			using (IInstanceSettingManager manager = this.Factory("Secret1234").CreateProxy<IInstanceSettingManager>())
			using (IInstanceSettingManager refused = this.Factory("wrong").CreateProxy<IInstanceSettingManager>())
			{
				int id = await manager.CreateAsync(-1, new InstanceSettingRequest { Section = "Transfer", Name = "Retries", ValueType = InstanceSettingValueTypeEnum.PositiveInteger32, Value = "5" });
				InstanceSettingResponse read = await manager.ReadAsync(-1, id);
				// The update sends the LastModifiedOn value from the read just before it. Sending
				// that same value again afterwards is rejected as a ConflictException, because the
				// first update has already changed it.
				await manager.UpdateAsync(-1, new InstanceSettingRequest { ArtifactID = id, Section = "Transfer", Name = "Retries", Value = "7" }, read.LastModifiedOn);

				Assert.Equal(("Retries", "5", InstanceSettingValueTypeEnum.PositiveInteger32, "jsmith"), (read.Name, read.Value, read.ValueType, read.CreatedBy.Name));
				Assert.Equal("7", (await manager.ReadAsync(-1, id)).Value);
				await Assert.ThrowsAsync<ConflictException>(() => manager.UpdateAsync(-1, new InstanceSettingRequest { ArtifactID = id, Section = "Transfer", Name = "Retries", Value = "8" }, read.LastModifiedOn));
				// id + 1 was never created, so reading it is expected to fail with a
				// ValidationException rather than return an empty result.
				await Assert.ThrowsAsync<ValidationException>(() => manager.ReadAsync(-1, id + 1));
				// The wrong password surfaces as a ServiceException that carries the server's own
				// message.
				Assert.Equal("Invalid credentials.", (await Assert.ThrowsAsync<ServiceException>(() => refused.ReadAsync(-1, id))).Message);
			}
		}

		[Fact]
		public async Task S2_ChoiceMassUpdate_GoesThroughTheModulesHub_WithProgressPerChoice_AndReportsAMissingChoice()
		{
			var progress = new Reports();
			using (IChoiceManager manager = this.Factory("Secret1234").CreateProxy<IChoiceManager>())
			{
				var field = new ObjectIdentifier { ArtifactID = 1039001 };
				int red = await manager.CreateAsync(WorkspaceId, new ChoiceRequest { Field = field, Name = "Red" });
				int green = await manager.CreateAsync(WorkspaceId, new ChoiceRequest { Field = field, Name = "Green" });
				// The middle request names artifact 999, which does not exist. The batch carries
				// on past it, so TotalChoices counts the 2 choices updated and Success is false.
				MassActionChoiceResponse response = await manager.UpdateAsync(
					WorkspaceId,
					new[] { new MassUpdateChoiceRequest { ArtifactID = red, Name = "Crimson" }, new MassUpdateChoiceRequest { ArtifactID = 999, Name = "None" }, new MassUpdateChoiceRequest { ArtifactID = green, Name = "Lime", Color = 3 } },
					CancellationToken.None,
					progress);

				Assert.Equal((2, false), (response.TotalChoices, response.Success));
				Assert.Contains("999", response.Message);
				// There is one report per request, the failed one included, with CompletedSteps 1,
				// 2 and 3, and the second report names the missing 999.
				Assert.Equal(new int?[] { 1, 2, 3 }, progress.Seen.Select(x => x.CompletedSteps));
				Assert.Contains("999", progress.Seen[1].Message);
				ChoiceResponse lime = await manager.ReadAsync(WorkspaceId, green);
				// Color 3 is set by the update, while the field given at creation is kept.
				Assert.Equal(("Lime", 3, 1039001), (lime.Name, lime.Color.ID, lime.Field.ArtifactID));
				Assert.Equal("Crimson", (await manager.ReadAsync(WorkspaceId, red)).Name);
			}
		}

		/// <summary>
		/// Builds a new factory on each call and resolves the REST API root against the server's
		/// base address.
		/// </summary>
		private ServiceFactory Factory(string password)
		{
			return new ServiceFactory(new ServiceFactorySettings(new Uri(this.server.BaseAddress, "/relativity.rest/api/"), new UsernamePasswordCredentials("jsmith", password)));
		}

		/// <summary>
		/// Adds each report to the list synchronously on the reporting call. This differs from
		/// Progress&lt;T&gt;, which posts to a captured context, so the reports are already present
		/// when UpdateAsync returns.
		/// </summary>
		private sealed class Reports : IProgress<ProgressReport>
		{
			public List<ProgressReport> Seen { get; } = new List<ProgressReport>();

			public void Report(ProgressReport value)
			{
				this.Seen.Add(value);
			}
		}
	}
}
