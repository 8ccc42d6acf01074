/*
 * HTTP request settings for an action step: target URL, header map, raw body text, and an optional
 * method from the enum.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Actions
{
	using System.Collections.Generic;

	public enum ActionHttpMethodType
	{
		Get,
		Post,
		Put,
		Delete,
		Patch,
	}

	public class ActionStepHttp
	{
		public string Url { get; set; }

		public Dictionary<string, string> Headers { get; set; }

		public string Body { get; set; }

		public ActionHttpMethodType? Method { get; set; }
	}
}
