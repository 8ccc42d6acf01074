using System;
using System.IO;
using System.Text;
using OILink;

namespace OutsideInExample
{
	/// <summary>
	/// Writes text into a file at an offset through StreamToBasicIO, then reads the file back
	/// through it in blocks.
	/// Usage: OutsideInExample.exe &lt;file&gt; &lt;offset&gt; &lt;text&gt;
	/// </summary>
	public static class Program
	{
		public static int Main(string[] args)
		{
			long offset;
			if (args.Length != 3 || !long.TryParse(args[1], out offset) || offset < 0)
			{
				Console.WriteLine("Usage: OutsideInExample.exe <file> <offset> <text>");
				return 1;
			}

			BasicIO io = new StreamToBasicIO(new FileStream(args[0], FileMode.OpenOrCreate, FileAccess.ReadWrite), args[0], true);
			try
			{
				var bytes = Encoding.UTF8.GetBytes(args[2]);
				var buf = new OILinkByteBuffer(bytes.Length);
				Array.Copy(bytes, buf.Buffer, bytes.Length);
				io.writeAt(offset, buf);
				Console.WriteLine($"wrote {buf.Size} byte(s) at {offset} of {io.getUnderlyingFile().FullName}; size now {io.getSize()}");

				var content = new MemoryStream();
				var block = new OILinkByteBuffer(16);
				int read;
				for (long position = 0; (read = io.readAt(position, block)) > 0; position += read)
				{
					content.Write(block.Buffer, 0, read);
				}
				Console.WriteLine($"read back {content.Length} byte(s): {Encoding.UTF8.GetString(content.ToArray())}");
			}
			finally
			{
				io.close();
			}
			return 0;
		}
	}
}
