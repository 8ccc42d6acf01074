using System;

namespace OILink
{
    /// <summary>
    /// A failure of the document-filter link that carries the SDK error code it reported.
    /// </summary>
    public class OILinkErrorCodeException : Exception
    {
        private readonly OILinkSccErr _sccErr;

        public OILinkErrorCodeException(string message, OILinkSccErr sccErr) : base(message)
        {
            _sccErr = sccErr;
        }

        public OILinkSccErr getSccErr()
        {
            return _sccErr;
        }
    }
}
