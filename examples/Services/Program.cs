/*
 * Builds one ServiceFactory from the REST URL and credentials, then runs the single command named
 * by the fourth argument through a service proxy and prints what comes back. Instance-setting
 * commands use the IInstanceSettingManager proxy opened in Main. Choice commands go to Choices,
 * which opens its own IChoiceManager proxy from the same factory while the first proxy is still
 * open. Every async call is waited on with GetAwaiter().GetResult(), so a fault comes out as the
 * service's own exception, which Main prints before returning exit code 2.
 */
using System;
using System.Linq;
using System.Threading;
using Newtonsoft.Json;
using Relativity.Services.DataContracts.DTOs;
using Relativity.Services.Interfaces.Choice;
using Relativity.Services.Interfaces.Choice.Models;
using Relativity.Services.Interfaces.InstanceSetting;
using Relativity.Services.Interfaces.InstanceSetting.Model;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.ServiceProxy;

namespace ServicesExample
{
	/// <summary>
	/// Calls the instance settings manager, or the choice manager, through a proxy from ServiceFactory and prints what
	/// came back.
	/// Usage: Services.exe &lt;restUrl&gt; &lt;user&gt; &lt;password&gt; create &lt;section&gt; &lt;name&gt; &lt;valueType&gt; &lt;value&gt;
	///      | read &lt;id&gt; | update &lt;id&gt; &lt;value&gt; | delete &lt;id&gt;
	///      | choice-create &lt;workspaceID&gt; &lt;fieldID&gt; &lt;name&gt;... | choice-update &lt;workspaceID&gt; &lt;choiceID&gt;=&lt;name&gt;...
	///      | choice-read &lt;workspaceID&gt; &lt;choiceID&gt;
	/// </summary>
	public static class Program
	{
		public static int Main(string[] args)
		{
			// Five arguments is enough only for read, delete and choice-create. Longer commands
			// such as create read further indices and throw IndexOutOfRangeException when
			// arguments are short, which the catch turns into exit code 2.
			if (args.Length < 5)
			{
				Console.WriteLine("Usage: Services.exe <restUrl> <user> <password> create <section> <name> <valueType> <value> | read <id> | update <id> <value> | delete <id>");
				Console.WriteLine("       | choice-create <workspaceID> <fieldID> <name>... | choice-update <workspaceID> <choiceID>=<name>... | choice-read <workspaceID> <choiceID>");
				return 1;
			}

			var factory = new ServiceFactory(new ServiceFactorySettings(new Uri(args[0]), new UsernamePasswordCredentials(args[1], args[2])));
			using (IInstanceSettingManager manager = factory.CreateProxy<IInstanceSettingManager>())
			{
				try
				{
					switch (args[3])
					{
						case "create":
							var request = new InstanceSettingRequest { Section = args[4], Name = args[5], ValueType = (InstanceSettingValueTypeEnum)Enum.Parse(typeof(InstanceSettingValueTypeEnum), args[6]), Value = args[7] };
							// Each instance-setting call passes -1 as its first argument.
							Console.WriteLine("created " + manager.CreateAsync(-1, request).GetAwaiter().GetResult());
							break;
						case "read":
							Console.WriteLine(JsonConvert.SerializeObject(manager.ReadAsync(-1, int.Parse(args[4])).GetAwaiter().GetResult(), Formatting.Indented));
							break;
						case "update":
							// Update reads the setting first so the request keeps its section,
							// name and value type unchanged, and so LastModifiedOn from that read
							// can be passed to UpdateAsync.
							InstanceSettingResponse read = manager.ReadAsync(-1, int.Parse(args[4])).GetAwaiter().GetResult();
							var update = new InstanceSettingRequest { ArtifactID = read.ArtifactID, Section = read.Section, Name = read.Name, ValueType = read.ValueType, Value = args[5] };
							manager.UpdateAsync(-1, update, read.LastModifiedOn).GetAwaiter().GetResult();
							// read.Value holds the value from before the update, so the line shows
							// old -> new.
							Console.WriteLine($"updated {read.ArtifactID}: {read.Value} -> {args[5]}");
							break;
						case "delete":
							manager.DeleteAsync(-1, int.Parse(args[4])).GetAwaiter().GetResult();
							Console.WriteLine("deleted " + args[4]);
							break;
						case "choice-create":
						case "choice-update":
						case "choice-read":
							Choices(factory, args);
							break;
						default:
							Console.WriteLine("unknown command " + args[3]);
							// Returning from inside the using still disposes the proxy.
							return 1;
					}
				}
				catch (Exception exception)
				{
					Console.WriteLine($"{exception.GetType().FullName}: {exception.Message}");
					return 2;
				}
			}

			return 0;
		}

		/// <summary>
		/// The choice manager's commands; a fault goes to the caller.
		/// </summary>
		private static void Choices(ServiceFactory factory, string[] args)
		{
			// The workspace ID is parsed before the proxy is created, so a non-numeric ID throws
			// before the choice manager is opened.
			int workspaceId = int.Parse(args[4]);
			using (IChoiceManager manager = factory.CreateProxy<IChoiceManager>())
			{
				switch (args[3])
				{
					case "choice-create":
						var field = new ObjectIdentifier { ArtifactID = int.Parse(args[5]) };
						// There is one CreateAsync call per name, each awaited before the next.
						// Choices are created in argument order, and a failure stops the remaining
						// names.
						foreach (string name in args.Skip(6))
						{
							Console.WriteLine($"created {manager.CreateAsync(workspaceId, new ChoiceRequest { Field = field, Name = name }).GetAwaiter().GetResult()} {name}");
						}

						break;
					case "choice-update":
						// Each argument is split at its first '=' only, so "12=Red=Dark" gives ID
						// 12 and name "Red=Dark". An argument with no '=' makes x[1] throw.
						MassUpdateChoiceRequest[] updates = args.Skip(5).Select(x => x.Split(new[] { '=' }, 2)).Select(x => new MassUpdateChoiceRequest { ArtifactID = int.Parse(x[0]), Name = x[1] }).ToArray();
						// All updates go in one request, and PrintProgress prints the reports made
						// while it runs.
						MassActionChoiceResponse response = manager.UpdateAsync(workspaceId, updates, CancellationToken.None, new PrintProgress()).GetAwaiter().GetResult();
						Console.WriteLine(JsonConvert.SerializeObject(response));
						break;
					default:
						// Only choice-read reaches this branch, because Main sends just the three
						// choice commands here.
						Console.WriteLine(JsonConvert.SerializeObject(manager.ReadAsync(workspaceId, int.Parse(args[5])).GetAwaiter().GetResult(), Formatting.Indented));
						break;
				}
			}
		}

		/// <summary>
		/// Prints each progress report as it comes.
		/// </summary>
		private sealed class PrintProgress : IProgress<ProgressReport>
		{
			public void Report(ProgressReport value)
			{
				Console.WriteLine($"progress {value.CompletedSteps}/{value.TotalSteps}: {value.Message}");
			}
		}
	}
}
