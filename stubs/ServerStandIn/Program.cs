// Stand-in for the web-service server: starts it on localhost:<port> over <dataFolder> until Enter or end of input.
using System;
using System.Threading;

namespace ServerStandIn
{
	internal static class Program
	{
		private static int Main(string[] args)
		{
			if (args.Length < 2 || !int.TryParse(args[0], out int port))
			{
				Console.WriteLine("usage: ServerStandIn.exe <port> <dataFolder>");
				return 1;
			}

			using (var server = new StandInServer(port, args[1]))
			{
				server.Start();
				Console.WriteLine($"listening on {server.BaseAddress} over {server.DataFolder}");
				if (Console.ReadLine() == null)
				{
					Thread.Sleep(Timeout.Infinite);
				}
			}

			return 0;
		}
	}
}
