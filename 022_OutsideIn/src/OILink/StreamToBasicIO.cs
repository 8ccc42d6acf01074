/*
 * Adapts a .NET Stream to the BasicIO operations; each positioned read or write first seeks the
 * stream, so every call moves its Position.
 */
using System;
using System.IO;

namespace OILink
{
    public class StreamToBasicIO : BasicIO
    {

        private Stream _Stream;
        private string _Filename;
        private bool _CloseFileOnCompletion = false;
        public StreamToBasicIO(Stream Reader, string Filename, bool CloseFileOnCompletion = false)
        {
            this._Stream = Reader;
            this._Filename = Filename;
            this._CloseFileOnCompletion = CloseFileOnCompletion;
        }

        public void open()
        {
        }

        public bool canRead()
        {
            return _Stream.CanRead;
        }

        public bool canWrite()
        {
            return _Stream.CanWrite;
        }

        /// <summary>
        /// Fills buf.Buffer from index 0 with up to buf.Size bytes and returns Stream.Read's count,
        /// which may be fewer than asked, or zero at end of stream; setting Position requires a
        /// seekable stream.
        /// </summary>
        public int readAt(long position, OILinkByteBuffer buf)
        {
            _Stream.Position = position;
            return _Stream.Read(buf.Buffer, 0, buf.Size);            
        }

        public void writeAt(long position, OILinkByteBuffer buf)
        {
            _Stream.Position = position;
            _Stream.Write(buf.Buffer, 0, buf.Size);
        }

        public long getSize()
        {
            return _Stream.Length;
        }

        /// <summary>
        /// Closes the stream only when the constructor flag was true; otherwise the caller keeps
        /// ownership of it.
        /// </summary>
        public void close()
        {
            if (_CloseFileOnCompletion)
            {
                _Stream?.Close();
            }
        }
        /// <summary>
        /// Returns null when no file name was supplied.
        /// </summary>
        public FileInfo getUnderlyingFile()
        {
            if (_Filename != null)
            {
                return new FileInfo(_Filename);
            }
            return null;
        }

        public String getUnderlyingFileName()
        {
            return _Filename;
        }

    }
}
