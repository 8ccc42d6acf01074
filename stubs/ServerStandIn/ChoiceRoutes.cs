// Stand-in for the server's choice manager (Relativity.Choices/workspace/{workspaceID}/choice under the REST API):
// create and read a choice, and the mass update as the long-running call of its SignalR hub, on instance.json's
// Choices (each with its WorkspaceID). Every call needs basic authentication of a user of instance.json.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Newtonsoft.Json.Linq;
using Relativity.Services.Exceptions;

namespace ServerStandIn
{
	public partial class StandInServer
	{
		private const string ChoicesRoute = "/relativity.rest/api/Relativity.Choices/workspace/{workspaceID}/choice";

		private void MapChoiceRoutes()
		{
			this.Map("POST", ChoicesRoute, context => this.WithData(context, data =>
			{
				int workspaceId = int.Parse(RouteValue(context, "workspaceID"), CultureInfo.InvariantCulture);
				var request = (JObject)JObject.Parse(ReadBody(context))["choiceRequest"];
				if (string.IsNullOrWhiteSpace((string)request?["Name"]))
				{
					throw new ValidationException("A choice needs a name.");
				}

				ReplyJson(context, this.ChangeInstanceList("Choices", choices =>
				{
					if (NameTaken(choices, workspaceId, request, null))
					{
						throw new ValidationException($"The field already has a choice named {request["Name"]}.");
					}

					int id = choices.Select(c => (int)c["ArtifactID"]).DefaultIfEmpty(1000000).Max() + 1;
					JObject user = UserOf(context.Request.Headers["Authorization"]);
					var created = new JObject
					{
						["ArtifactID"] = id, ["WorkspaceID"] = workspaceId, ["CreatedOn"] = DateTime.UtcNow, ["CreatedBy"] = user,
						["Field"] = request["Field"], ["Parent"] = request["Parent"], ["Order"] = request["Order"], ["KeyboardShortcut"] = request["KeyboardShortcut"],
					};
					UpdateChoice(created, request, user);
					choices.Add(created);
					return id;
				}));
			}));
			this.Map("GET", ChoicesRoute + "/{choiceID}", context => this.WithData(context, data =>
			{
				int workspaceId = int.Parse(RouteValue(context, "workspaceID"), CultureInfo.InvariantCulture);
				int id = int.Parse(RouteValue(context, "choiceID"), CultureInfo.InvariantCulture);
				ReplyJson(context, FindChoice(data.Choices, workspaceId, id) ?? throw new ValidationException($"Choice {id} does not exist in workspace {workspaceId}."));
			}));
			this.MapHub("Relativity.Services.Interfaces.Choice.IChoiceModule/Choices Manager", "UpdateAsync", this.MassUpdateChoices);
		}

		/// <summary>
		/// Updates each choice asked for that exists and keeps its name unique in its field, reporting each one; the
		/// others are named, with the reason, in the reports and in the response's message.
		/// </summary>
		private object MassUpdateChoices(LongRunningCall call)
		{
			int workspaceId = (int)call.Arguments[0];
			JArray requests = (JArray)call.Arguments[1];
			JObject user = UserOf(call.Authorization);
			var failed = new List<string>();
			for (int i = 0; i < requests.Count; i++)
			{
				var request = (JObject)requests[i];
				int id = (int)request["ArtifactID"];
				string problem = this.ChangeInstanceList("Choices", choices =>
				{
					JObject choice = FindChoice(choices, workspaceId, id);
					if (choice == null || NameTaken(choices, workspaceId, new JObject { ["Field"] = choice["Field"], ["Name"] = request["Name"] }, choice))
					{
						return choice == null ? "does not exist" : $"name {request["Name"]} taken";
					}

					UpdateChoice(choice, request, user);
					return null;
				});
				if (problem != null)
				{
					failed.Add($"{id} ({problem})");
				}

				call.Report(new { Message = problem == null ? $"Choice {id} updated." : $"Choice {id} not updated: {problem}.", CompletedSteps = i + 1, TotalSteps = requests.Count });
			}

			int total = requests.Count - failed.Count;
			return new
			{
				TotalChoices = total,
				Success = failed.Count == 0,
				Message = failed.Count == 0 ? $"{total} choices updated." : $"{total} of {requests.Count} choices updated; not updated: {string.Join(", ", failed)}.",
			};
		}

		/// <summary>
		/// Whether another choice of the workspace's field than the one given already bears the request's name.
		/// </summary>
		private static bool NameTaken(IEnumerable<JToken> choices, int workspaceId, JObject request, JObject except)
		{
			return !string.IsNullOrEmpty((string)request["Name"]) && choices.Any(c => c != except && (int)c["WorkspaceID"] == workspaceId
				&& (int?)c.SelectToken("Field.ArtifactID") == (int?)request.SelectToken("Field.ArtifactID")
				&& string.Equals((string)c["Name"], (string)request["Name"], StringComparison.OrdinalIgnoreCase));
		}

		private static JObject FindChoice(IEnumerable<JToken> choices, int workspaceId, int id)
		{
			return choices.Cast<JObject>().FirstOrDefault(c => (int)c["WorkspaceID"] == workspaceId && (int)c["ArtifactID"] == id);
		}

		/// <summary>
		/// Takes the request's color, and its name, keywords and notes where it gives them.
		/// </summary>
		private static void UpdateChoice(JObject choice, JObject request, JObject user)
		{
			foreach (string field in new[] { "Name", "Keywords", "Notes" })
			{
				if (!string.IsNullOrEmpty((string)request[field]))
				{
					choice[field] = request[field];
				}
			}

			choice["Color"] = new JObject { ["ID"] = request["Color"] };
			choice["LastModifiedOn"] = DateTime.UtcNow;
			choice["LastModifiedBy"] = user;
		}
	}
}
