namespace Backend.Tests.RelativityTransfer
{
	using System;
	using System.Collections.Generic;
	using Relativity.Transfer;

	/// <summary>A log keeping its formatted messages.</summary>
	internal sealed class ListLog : ITransferLog
	{
		public List<string> Messages { get; } = new List<string>();

		public bool IsEnabled { get; set; } = true;

		public void Dispose() { }

		public void LogVerbose(string m, params object[] v) => this.Add(m, v);
		public void LogVerbose(Exception e, string m, params object[] v) => this.Add(m, v);
		public void LogDebug(string m, params object[] v) => this.Add(m, v);
		public void LogDebug(Exception e, string m, params object[] v) => this.Add(m, v);
		public void LogInformation(string m, params object[] v) => this.Add(m, v);
		public void LogInformation(Exception e, string m, params object[] v) => this.Add(m, v);
		public void LogWarning(string m, params object[] v) => this.Add(m, v);
		public void LogWarning(Exception e, string m, params object[] v) => this.Add(m, v);
		public void LogError(string m, params object[] v) => this.Add(m, v);
		public void LogError(Exception e, string m, params object[] v) => this.Add(m, v);
		public void LogFatal(string m, params object[] v) => this.Add(m, v);
		public void LogFatal(Exception e, string m, params object[] v) => this.Add(m, v);

		private void Add(string message, object[] values)
		{
			lock (this.Messages)
			{
				this.Messages.Add(message);
			}
		}
	}

	/// <summary>The server's service factory for a job that looks nothing up: rates pass unchanged.</summary>
	internal sealed class LocalServiceFactory : IRelativityServiceFactory, ITargetRateValidator, ITargetRateThrottler
	{
		public RelativityConnectionInfo ConnectionInfo => new RelativityConnectionInfo();
		public int MaxRetryAttempts { get; set; }
		public double TimeoutSeconds { get; set; }
		public IPathValidationProvider PathValidationProvider { get; } = new PathValidationProvider();
		public ITargetRateValidator CreateTargetRateValidator() => this;
		public ITargetRateThrottler CreateTargetRateThrottler() => this;
		public void Validate(int minRateMbps, int targetRateMbps) { }
		public void Validate(ClientConfiguration configuration) { }
		public void ThrottleToMaxAllowedValue(ClientConfiguration configuration) { }
		public int ThrottleToMaxAllowedValue(int targetRateMbps) => targetRateMbps;
		public ICredentialService CreateCredentialService() => throw new NotSupportedException();
		public IApmMetricsService CreateApmMetricsService() => throw new NotSupportedException();
		public IInstanceDetailsService CreateInstanceDetailsService() => throw new NotSupportedException();
		public IRelativityManagerService CreateRelativityManagerService(IUserManagerService service) => throw new NotSupportedException();
		public IRelativityManagerService CreateRelativityManagerService(IUserManagerService service, ClientConfiguration configuration) => throw new NotSupportedException();
		public IResourcePoolService CreateResourcePoolService() => throw new NotSupportedException();
		public IResourceServerService CreateResourceServerService() => throw new NotSupportedException();
		public IUserManagerService CreateUserManagerService() => throw new NotSupportedException();
		public IUserManagerService CreateUserManagerService(ClientConfiguration configuration) => throw new NotSupportedException();
		public IWorkspaceService CreateWorkspaceService() => throw new NotSupportedException();
		public IFileShareService CreateFileShareService(int fileShareId) => throw new NotSupportedException();
		public IInstanceSettingService CreateInstanceSettingService() => throw new NotSupportedException();
	}
}
