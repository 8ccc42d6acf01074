/*
 * Tests StreamToBasicIO, which puts a .NET Stream behind the BasicIO interface with offset-based
 * readAt and writeAt, a size, the underlying file, and a close that may or may not close the
 * stream.
 */
using System.IO;
using System.Text;
using OILink;
using Xunit;

namespace Backend.Tests.OutsideIn
{
	public class StreamToBasicIOTests
	{
		/// <summary>
		/// Makes a buffer exactly as long as the ASCII text and fills it, so a write sends every
		/// byte of it.
		/// </summary>
		private static OILinkByteBuffer Bytes(string s)
		{
			var buf = new OILinkByteBuffer(s.Length);
			Encoding.ASCII.GetBytes(s, 0, s.Length, buf.Buffer, 0);
			return buf;
		}

		// O1: write and read a file through the adapter at given offsets.
		[Fact]
		public void Reads_and_writes_a_file_at_offsets()
		{
			var path = Path.GetTempFileName();
			File.WriteAllText(path, "hello world");
			using (var stream = new FileStream(path, FileMode.Open, FileAccess.ReadWrite))
			{
				BasicIO io = new StreamToBasicIO(stream, path);
				// Writing at offset 6 overwrites "world" in place, so the size stays 11 and the
				// first five bytes still read "hello".
				io.writeAt(6, Bytes("WORLD"));
				var buf = new OILinkByteBuffer(5);
				Assert.Equal(5, io.readAt(0, buf));
				Assert.Equal("hello", Encoding.ASCII.GetString(buf.Buffer));
				Assert.Equal(11, io.getSize());
				Assert.Equal(path, io.getUnderlyingFile().FullName);
			}
			Assert.Equal("hello WORLD", File.ReadAllText(path));
			File.Delete(path);
		}

		/// <summary>
		/// With a 2-byte buffer over "abcd", reading at 2 fills the buffer, reading at 3 returns 1
		/// byte, and reading at 4, the end, returns 0.
		/// </summary>
		[Theory]
		[InlineData(2, "cd", 2)]
		[InlineData(3, "d", 1)]
		[InlineData(4, "", 0)]
		public void Read_near_the_end_returns_what_is_left(long position, string expected, int count)
		{
			var io = new StreamToBasicIO(new MemoryStream(Encoding.ASCII.GetBytes("abcd")), null);
			var buf = new OILinkByteBuffer(2);
			Assert.Equal(count, io.readAt(position, buf));
			Assert.Equal(expected, Encoding.ASCII.GetString(buf.Buffer, 0, count));
		}

		[Theory]
		[InlineData(false, true)]
		[InlineData(true, false)]
		public void Close_closes_the_stream_only_when_asked(bool closeOnCompletion, bool stillOpen)
		{
			var stream = new MemoryStream(new byte[4]);
			// A disposed MemoryStream reports CanRead as false, which is how the test sees whether
			// close closed it.
			new StreamToBasicIO(stream, null, closeOnCompletion).close();
			Assert.Equal(stillOpen, stream.CanRead);
		}
	}
}
