using System;
using Newtonsoft.Json;
using Relativity.Services.Interfaces.InstanceSetting;
using Relativity.Services.Interfaces.InstanceSetting.Model;
using Relativity.Services.ServiceProxy;

namespace ServicesExample
{
	/// <summary>
	/// Calls the instance settings manager through a proxy from ServiceFactory and prints what came back.
	/// Usage: Services.exe &lt;restUrl&gt; &lt;user&gt; &lt;password&gt; create &lt;section&gt; &lt;name&gt; &lt;valueType&gt; &lt;value&gt;
	///      | read &lt;id&gt; | update &lt;id&gt; &lt;value&gt; | delete &lt;id&gt;
	/// </summary>
	public static class Program
	{
		public static int Main(string[] args)
		{
			if (args.Length < 5)
			{
				Console.WriteLine("Usage: Services.exe <restUrl> <user> <password> create <section> <name> <valueType> <value> | read <id> | update <id> <value> | delete <id>");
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
							Console.WriteLine("created " + manager.CreateAsync(-1, request).GetAwaiter().GetResult());
							break;
						case "read":
							Console.WriteLine(JsonConvert.SerializeObject(manager.ReadAsync(-1, int.Parse(args[4])).GetAwaiter().GetResult(), Formatting.Indented));
							break;
						case "update":
							InstanceSettingResponse read = manager.ReadAsync(-1, int.Parse(args[4])).GetAwaiter().GetResult();
							var update = new InstanceSettingRequest { ArtifactID = read.ArtifactID, Section = read.Section, Name = read.Name, ValueType = read.ValueType, Value = args[5] };
							manager.UpdateAsync(-1, update, read.LastModifiedOn).GetAwaiter().GetResult();
							Console.WriteLine($"updated {read.ArtifactID}: {read.Value} -> {args[5]}");
							break;
						case "delete":
							manager.DeleteAsync(-1, int.Parse(args[4])).GetAwaiter().GetResult();
							Console.WriteLine("deleted " + args[4]);
							break;
						default:
							Console.WriteLine("unknown command " + args[3]);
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
	}
}
