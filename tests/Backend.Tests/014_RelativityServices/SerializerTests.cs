/*
 * Tests the JSON serializers of Relativity.Services by feeding them ExpandoObjects parsed the way
 * the service's reader parses them. The tests check that field values are typed by field type,
 * that field references round-trip, that query and sort parts are read under various key casings,
 * and which inputs raise ServiceSerializationException.
 */
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Linq;
using Newtonsoft.Json;
using Relativity.Services.Exceptions;
using Relativity.Services.Objects.DataContracts;
using Relativity.Services.Objects.Helpers;
using Relativity.Services.Objects.Serialization;
using Relativity.Services.Serialization;
using Xunit;
using Query = Relativity.Services.Query;

namespace Backend.Tests.RelativityServices
{
	public class SerializerTests
	{
		// What the service's JSON reader hands the serializers: ExpandoObject, long, double, List<object>.
		private static ExpandoObject Wire(string json) => JsonConvert.DeserializeObject<ExpandoObject>(json, new Newtonsoft.Json.Converters.ExpandoObjectConverter());

		private static string Json(object value) => JsonConvert.SerializeObject(value);

		[Fact]
		public void FVPSerializer_RoundTripsNestedObjectLists()
		{
			// The first related object has one Guid and is not secured; the second has no Guids
			// and is secured.
			const string value = "[{\"ArtifactID\":1,\"Guids\":[\"9c64b2aa-4a10-4b55-9d8a-3c2b2a3b2c1d\"],\"Name\":\"A\",\"ItemSecured\":false},{\"ArtifactID\":2,\"Guids\":[],\"Name\":\"B\",\"ItemSecured\":true}]";
			var serializer = new FVPSerializer();

			// The field type "MultipleObject" is what turns the value into a list of
			// RelativityObjectValue.
			FieldValuePair pair = serializer.TransformForDeserialize(Wire("{\"Field\":{\"Name\":\"Custodians\",\"FieldType\":\"MultipleObject\"},\"Value\":" + value + "}"));

			var objects = Assert.IsType<List<RelativityObjectValue>>(pair.Value);
			Assert.Equal(new Guid("9c64b2aa-4a10-4b55-9d8a-3c2b2a3b2c1d"), objects[0].Guids.Single());
			Assert.True(objects[1].ItemSecured);
			// Serializing the pair again reproduces the input JSON for Value exactly, including
			// property order.
			Assert.EndsWith("\"Value\":" + value + "}", Json(serializer.TransformForSerialize(pair)));
		}

		[Fact]
		public void QueryResultSlimSerializer_TypesEachValueByItsField()
		{
			// Each entry in Values is typed by the Fields entry at the same index: WholeNumber,
			// then MultipleChoice, then Date.
			var result = new QueryResultSlimSerializer().TransformForDeserialize(Wire(
				"{\"TotalCount\":1,\"Fields\":[{\"Name\":\"Pages\",\"FieldType\":\"WholeNumber\"},{\"Name\":\"Tags\",\"FieldType\":\"MultipleChoice\"},{\"Name\":\"Sent\",\"FieldType\":\"Date\"}]," +
				"\"Objects\":[{\"ArtifactID\":5,\"Values\":[12,[{\"ArtifactID\":3,\"Name\":\"Hot\"}],\"2020-01-02T00:00:00\"]}]}"));

			var values = result.Objects.Single().Values;
			// The reader supplies a long, so this passes only if the serializer turned it into an
			// int.
			Assert.Equal(12, values[0]);
			Assert.Equal("Hot", Assert.IsType<List<Choice>>(values[1]).Single().Name);
			Assert.Equal(new DateTime(2020, 1, 2), values[2]);
			// A string given for a WholeNumber field throws, and the message names the field.
			var bad = Assert.Throws<ServiceSerializationException>(() => new QueryResultSlimSerializer().TransformForDeserialize(Wire(
				"{\"Fields\":[{\"Name\":\"Pages\",\"FieldType\":\"WholeNumber\"}],\"Objects\":[{\"Values\":[\"many\"]}]}")));
			Assert.Contains("Pages", bad.Message);
		}

		[Fact]
		public void FieldRefSerializers_RoundTripTheReference()
		{
			var guid = Guid.NewGuid();
			var pair = new FieldRefValuePair { Field = new FieldRef { ArtifactID = 4, Guid = guid, Name = "N", ViewFieldID = 8 }, Value = "v" };
			var serializer = new FRVPSerializer();

			// The pair goes to JSON text and through the wire parser before it is read back, as it
			// would over the service.
			var back = serializer.TransformForDeserialize(Wire(Json(serializer.TransformForSerialize(pair))));

			Assert.Equal(new object[] { 4, guid, "N", 8, "v" }, new object[] { back.Field.ArtifactID, back.Field.Guid, back.Field.Name, back.Field.ViewFieldID, back.Value });
		}

		[Fact]
		public void QuerySerializer_ReadsEveryPart()
		{
			// Key casing varies across the input, the lowercase "descending" is parsed, and the
			// saved search id arrives as the string "12".
			Query query = new QuerySerializer().TransformForDeserialize(Wire(
				"{\"condition\":\"'A' == 1\",\"sorts\":[{\"Direction\":\"descending\",\"FieldIdentifier\":{\"name\":\"A\"},\"Order\":2}]," +
				"\"relationalField\":{\"Guids\":[\"9c64b2aa-4a10-4b55-9d8a-3c2b2a3b2c1d\"]},\"sampleParameters\":{\"fixedSampleSize\":10}," +
				"\"searchProviderCondition\":{\"input\":\"x\",\"artifactId\":7},\"ExecutingSavedSearchId\":\"12\"}"));

			Assert.Equal("'A' == 1", query.Condition);
			Assert.Equal(new object[] { SortEnum.Descending, "A", 2 }, new object[] { query.Sorts[0].Direction, query.Sorts[0].FieldIdentifier.Name, query.Sorts[0].Order });
			Assert.Equal(new Guid("9c64b2aa-4a10-4b55-9d8a-3c2b2a3b2c1d"), query.RelationalField.Guids.Single());
			Assert.Equal(10, query.SampleParameters.FixedSampleSize);
			// The searchProviderCondition's artifactId is read into SearchIndex.ArtifactID.
			Assert.Equal(7, query.SearchProviderCondition.SearchIndex.ArtifactID);
			Assert.Equal(12, query.ExecutingSavedSearchId);
			// A condition given as a number rather than a string throws.
			Assert.Throws<ServiceSerializationException>(() => new QuerySerializer().TransformForDeserialize(Wire("{\"condition\":5}")));
		}

		/// <summary>
		/// A direction is valid as the number 1 or as a name in any casing. 5 and "Up" are
		/// rejected, as is the row whose FieldIdentifier is empty.
		/// </summary>
		[Theory]
		[InlineData("{\"Direction\":1,\"FieldIdentifier\":{\"ArtifactID\":3}}", true)]
		[InlineData("{\"Direction\":\"ASCENDING\",\"FieldIdentifier\":{\"ArtifactID\":3}}", true)]
		[InlineData("{\"Direction\":5,\"FieldIdentifier\":{\"ArtifactID\":3}}", false)]
		[InlineData("{\"Direction\":\"Up\",\"FieldIdentifier\":{\"ArtifactID\":3}}", false)]
		[InlineData("{\"Direction\":0,\"FieldIdentifier\":{}}", false)]
		public void SortSerializer_ParsesDirectionAndField(string json, bool valid)
		{
			if (valid)
				Assert.Equal(3, new SortSerializer().TransformForDeserialize(Wire(json)).FieldIdentifier.ArtifactID);
			else
				Assert.Throws<ServiceSerializationException>(() => new SortSerializer().TransformForDeserialize(Wire(json)));
		}

		[Fact]
		public void RefHelpers_ReadTheKeysTheyCheck()
		{
			var objectType = new Relativity.Services.Objects.Helpers.ObjectTypeRefHelper().DeserializeObjectTypeRef(Wire("{\"ArtifactTypeID\":10,\"Guids\":[\"9c64b2aa-4a10-4b55-9d8a-3c2b2a3b2c1d\"]}"));
			Assert.Equal(10, objectType.ArtifactTypeID);
			Assert.Equal(new Guid("9c64b2aa-4a10-4b55-9d8a-3c2b2a3b2c1d"), objectType.Guid);
			Assert.Null(new Relativity.Services.Objects.Helpers.ObjectTypeRefHelper().DeserializeObjectTypeRef(Wire("{\"Name\":\"Document\"}")).Guid);

			// The keys "fileId", "FileName" and "uploadedFileGuid" do not match the property
			// casing but are still read.
			var file = new FileRefHelper().DeserializeFileRef(Wire("{\"fileId\":3,\"FileName\":\"a.txt\",\"uploadedFileGuid\":\"9c64b2aa-4a10-4b55-9d8a-3c2b2a3b2c1d\"}"));
			Assert.Equal(new object[] { 3, "a.txt" }, new object[] { file.FileID, file.Filename });
			Assert.Equal("Smith", new UserRefHelper().DeserializeUserRef(Wire("{\"Name\":\"Smith\"}")).Name);
			// An empty object gives no key to identify a user, so reading it throws.
			Assert.Throws<ServiceSerializationException>(() => new UserRefHelper().DeserializeUserRef(Wire("{}")));
		}

		[Fact]
		public void FileRefHelper_ReadsAFileRefWithoutAnUpload()
		{
			// An explicit null upload Guid reads as null and does not throw.
			var file = new FileRefHelper().DeserializeFileRef(Wire("{\"FileID\":3,\"Filename\":\"a.txt\",\"UploadedFileGuid\":null}"));

			Assert.Equal(new object[] { 3, "a.txt", null }, new object[] { file.FileID, file.Filename, file.UploadedFileGuid });
		}
	}
}
