using System;
using System.IO;

namespace OILink
{
    /// <summary>
    /// What the document-filter link reads from and writes to: a source or sink addressed by
    /// position. StreamToBasicIO is the implementation over a .NET stream.
    /// </summary>
    public interface BasicIO
    {
        void open();

        bool canRead();

        bool canWrite();

        /// <summary>Reads up to buf.Size bytes at position into buf.Buffer; returns the count read, 0 at end.</summary>
        int readAt(long position, OILinkByteBuffer buf);

        /// <summary>Writes buf.Size bytes of buf.Buffer at position.</summary>
        void writeAt(long position, OILinkByteBuffer buf);

        long getSize();

        void close();

        FileInfo getUnderlyingFile();

        String getUnderlyingFileName();
    }
}
