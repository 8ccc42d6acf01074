namespace OILink
{
    /// <summary>
    /// A fixed-size block of bytes passed to BasicIO reads and writes.
    /// </summary>
    public class OILinkByteBuffer
    {
        public OILinkByteBuffer(int size)
        {
            Buffer = new byte[size];
        }

        public byte[] Buffer { get; }

        public int Size => Buffer.Length;
    }
}
