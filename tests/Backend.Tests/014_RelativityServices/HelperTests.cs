/*
 * Tests helper extensions from several Relativity.Services namespaces: nested-set numbering of a
 * hierarchy, ordering of a nested list, field lookup and references on objects, ExpandoObject key
 * reads, a BinaryFormatter round trip of OpenIDConnectProvider, and name-to-value helpers. Node is
 * the small tree type used by the hierarchy tests.
 */
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Formatters.Binary;
using Relativity.Services.DashboardObject;
using Relativity.Services.HierarchyExtensions;
using Relativity.Services.Objects.DataContracts;
using Relativity.Services.Objects.Extensions;
using Relativity.Services.Objects.Models;
using Relativity.Services.Permission;
using Relativity.Services.Search;
using Relativity.Services.Security.Models;
using Xunit;

namespace Backend.Tests.RelativityServices
{
	public class HelperTests
	{
		/// <summary>
		/// Node is itself the list of its child ids, which ToNestedList reads. A Parent of 0 marks
		/// a top-level node.
		/// </summary>
		private class Node : List<int>
		{
			public int Id;
			public int Parent;
		}

		[Fact]
		public void AsHierarchy_NumbersNestedSetsInPreOrder()
		{
			var items = new[] { new Node { Id = 1 }, new Node { Id = 2, Parent = 1 }, new Node { Id = 3, Parent = 2 }, new Node { Id = 4, Parent = 1 }, new Node { Id = 5 } };

			var flat = items.AsHierarchy(n => n.Id, n => n.Parent).GetFlatChildren();

			// A pre-order walk gives each node its Left number on entry and its Right number on
			// exit. Node 3 takes 3-4, node 2 closes at 5, node 4 takes 6-7, node 1 closes at 8,
			// and node 5 takes 9-10.
			Assert.Equal("1:0:1-8 2:1:2-5 3:2:3-4 4:1:6-7 5:0:9-10", string.Join(" ", flat.Select(n => $"{n.Node.Id}:{n.Depth}:{n.Left}-{n.Right}")));
			// flat[2] is node 3. Its parent chain, after the first entry is skipped, lists 2 and
			// then 1, nearest first.
			Assert.Equal(new[] { 2, 1 }, flat[2].GetParents().Skip(1).Select(p => p.Node.Id));
		}

		[Fact]
		public void ToNestedList_PutsParentsBeforeTheChildrenTheyHold()
		{
			var root = new Node { Id = 1 };
			root.Add(2); // holds child 2, not child 4
			var items = new[] { new Node { Id = 4, Parent = 1 }, root, new Node { Id = 2, Parent = 1 } };

			// Node 4 names 1 as its parent but is left out because 1's list lacks it. Node 1 comes
			// out first even though it was second in the input.
			Assert.Equal(new[] { 1, 2 }, items.ToNestedList(n => n.Id, n => n.Parent, n => n.Id).Select(n => n.Id));
		}

		[Fact]
		public void ObjectHelpers_FindFieldsAndMakeReferences()
		{
			var guid = Guid.NewGuid();
			var obj = new RelativityObject
			{
				ArtifactID = 9,
				Guids = new List<Guid> { guid },
				FieldValues = new List<FieldValuePair> { new FieldValuePair { Field = new Field { ArtifactID = 3, Name = "Title", Guids = new List<Guid>() }, Value = "memo" } }
			};

			// The name lookup ignores case, and the number finds a field by ArtifactID. The
			// object's own Guid matches no field, so that lookup throws.
			Assert.Equal("memo", obj["title"].Value);
			Assert.Equal("memo", obj[3].Value);
			Assert.Throws<KeyNotFoundException>(() => obj[guid]);
			Assert.Equal(guid, obj.ToRef().Guid);
			// A field with no Guids gives a reference whose Guid is null.
			Assert.Null(new Field { Guids = new List<Guid>() }.ToRef().Guid);

			dynamic expando = new ExpandoObject();
			expando.artifactId = 4L;
			// The key lookup ignores case, so "ArtifactID" finds "artifactId". A missing key
			// returns the default value given.
			Assert.Equal(4L, ((ExpandoObject)expando).GetPropertyWithKey<long>("ArtifactID"));
			Assert.Equal(-1L, ((ExpandoObject)expando).GetPropertyWithKey("Missing", -1L));
		}

		[Fact]
		public void OpenIDConnectProvider_RoundTripsItsFlowAndScopes()
		{
			var flow = OAuth2Flow.ClientCredentials;
			var provider = new OpenIDConnectProvider { Name = "idp", Flow = flow, Authority = new Uri("https://idp.local/") };
			provider.AddScopesRange(new[] { "email", "OPENID", "" });
			var stream = new MemoryStream();
			new BinaryFormatter().Serialize(stream, provider);
			stream.Position = 0;

			var back = (OpenIDConnectProvider)new BinaryFormatter().Deserialize(stream);

			Assert.Equal(flow, back.Flow);
			// After the round trip, scopes are lowercased, the empty entry is dropped, and
			// "openid" comes first.
			Assert.Equal(new[] { "openid", "email" }, back.Scopes);
			Assert.Equal(provider.Authority, back.Authority);
			Assert.Null(back.RedirectUri);
		}

		[Theory]
		[InlineData("mass operations", 8, "Mass Operations")]
		[InlineData("Unheard", 0, "Unheard")]
		public void PermissionType_ParsesNames(string name, int id, string storedName)
		{
			var type = PermissionType.GetTypeFromString(name);
			Assert.Equal(new object[] { id, storedName }, new object[] { type.ID, type.Name });
			Assert.Equal(id, PermissionType.GetTypeFromID(id).ID);
		}

		[Fact]
		public void SecurityAndSearchHelpers_MapTheirNames()
		{
			Assert.Equal(OAuth2Flow.ClientCredentials, OAuth2FlowHelper.GetOAuth2FlowByDescription("Client Credentials"));
			// Assert.Throws checks the exact type, so the helper must throw Exception itself and
			// not a subclass.
			Assert.Throws<Exception>(() => OAuth2FlowHelper.GetOAuth2FlowByDescription("ClientCredentials"));
			Assert.Equal(ProviderType.OpenIDConnect, ProviderTypeHelper.GetProviderTypeByDescription("OpenID Connect"));
			// Unlike the flow helper, an unknown provider description returns None instead of
			// throwing.
			Assert.Equal(ProviderType.None, ProviderTypeHelper.GetProviderTypeByDescription("password"));
			Assert.Equal(typeof(dtSearch), new SavedSearchRef { SearchType = "dtSearch" }.GetSearchType());
			Assert.Null(new SavedSearchRef { SearchType = "keywordsearch" }.GetSearchType());
			Assert.True(PermissionType.Edit.IsSinglePermissionType());
			// The two references differ only in PermissionID and still compare equal.
			Assert.True(new PermissionRef { PermissionID = 1, ArtifactType = new ArtifactTypeIdentifier { ID = 10 }, Name = "A" }
				.Equals(new PermissionRef { PermissionID = 2, ArtifactType = new ArtifactTypeIdentifier { ID = 10 }, Name = "A" }));
			var status = new DeleteStatus(true, false, new[] { new ObjectDependency("Field", "Unlink", -1, "x") });
			Assert.True(status.HasLinkedObjects && status.HasRestrictedLinkedObjects);
		}
	}
}
