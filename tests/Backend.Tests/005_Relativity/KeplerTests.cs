/*
 * Checks pieces of the Kepler library. ServiceException survives a BinaryFormatter round trip.
 * KeplerStream and KeplerResponseStream hand on content, status and headers. TransformHelpers
 * converts JSON-decoded values, such as longs and strings, into typed values, throwing
 * ServiceSerializationException for values that do not fit.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Runtime.Serialization.Formatters.Binary;
using System.Text;
using Relativity.Kepler.Serialization;
using Relativity.Kepler.Transport;
using Relativity.Services.Exceptions;
using Xunit;

namespace Backend.Tests.Kepler
{
	public class KeplerTests
	{
		[Fact]
		public void ServiceException_RoundTripsThroughTheFormatterWithItsDetails()
		{
			var fault = new ServiceException("taken", new InvalidOperationException("inner"));
			var stream = new MemoryStream();
			new BinaryFormatter().Serialize(stream, fault);
			stream.Position = 0;

			var back = Assert.IsType<ServiceException>(new BinaryFormatter().Deserialize(stream));

			Assert.Equal("taken", back.Message);
			// The inner exception passed to the constructor comes back as ErrorDetails, not only
			// as InnerException.
			Assert.Equal("inner", Assert.IsType<InvalidOperationException>(back.ErrorDetails).Message);
		}

		[Fact]
		public async System.Threading.Tasks.Task KeplerStreams_HandOnTheContentAndTheResponseHeaders()
		{
			var sent = new KeplerStream(new MemoryStream(Encoding.UTF8.GetBytes("abc")));
			// The cast expects GetStreamAsync to hand back a MemoryStream here.
			var copy = (MemoryStream)await sent.GetStreamAsync();
			Assert.Equal("abc", Encoding.UTF8.GetString(copy.ToArray()));

			var message = new HttpResponseMessage(HttpStatusCode.Accepted) { Content = new StringContent("xyz") };
			message.Headers.Add("X-Test", "1");
			using (var received = new KeplerResponseStream(message))
			{
				Assert.Equal(HttpStatusCode.Accepted, received.StatusCode);
				Assert.Equal("1", received.Headers["X-Test"]);
				// StringContent's default content type is "text/plain; charset=utf-8", hence
				// StartsWith.
				Assert.StartsWith("text/plain", received.ContentType);
				Assert.Equal("xyz", new StreamReader(await received.GetStreamAsync()).ReadToEnd());
			}
		}

		[Fact]
		public async System.Threading.Tasks.Task KeplerStream_GivesItsContentToAReaderFromTheStart()
		{
			using (var sent = new KeplerStream(new MemoryStream(Encoding.UTF8.GetBytes("abc"))))
			{
				Assert.Equal("abc", new StreamReader(await sent.GetStreamAsync()).ReadToEnd());
			}
		}

		/// <summary>
		/// 3,000,000,000 exceeds int.MaxValue (2,147,483,647). The plain 5 is a boxed Int32, not a
		/// long, so it is rejected as well.
		/// </summary>
		[Theory]
		[InlineData(5L, true)]
		[InlineData(3000000000L, false)]
		[InlineData(5, false)]
		public void ObjectAsLongToInt_AcceptsOnlyALongInIntRange(object input, bool accepted)
		{
			if (accepted)
				Assert.Equal(5, input.ObjectAsLongToInt("p"));
			else
				Assert.Throws<ServiceSerializationException>(() => input.ObjectAsLongToInt("p"));
		}

		[Fact]
		public void ObjectListToTypedList_TypesJsonArrays()
		{
			// JSON numbers arrive as longs and come back as a List<int>. A Guid string comes back
			// as a Guid. A list mixing a long with a double, and a value that is not a list, both
			// throw.
			Assert.Equal(new List<int> { 1, 2 }, TransformHelpers.ObjectListToTypedList(new List<object> { 1L, 2L }, "p"));
			var guid = Guid.NewGuid();
			Assert.Equal(new List<Guid> { guid }, TransformHelpers.ObjectListToTypedList(new List<object> { guid.ToString() }, "p"));
			Assert.Throws<ServiceSerializationException>(() => TransformHelpers.ObjectListToTypedList(new List<object> { 1L, 2.5 }, "p"));
			Assert.Throws<ServiceSerializationException>(() => TransformHelpers.ObjectListToTypedList("x", "p"));
		}
	}
}
