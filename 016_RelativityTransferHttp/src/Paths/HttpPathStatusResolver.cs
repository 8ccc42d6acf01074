/*
 * Turns an exception raised while transferring a path into a transfer path status, then passes
 * that status to the injected general resolver, whose answer is what Resolve returns.
 */
using System;
using System.IO;
using Relativity.Transfer.Paths;

namespace Relativity.Transfer.Http.Paths
{
	internal class HttpPathStatusResolver : IHttpPathStatusResolver
    {
        private readonly IPathStatusResolver pathStatusResolver;

        public HttpPathStatusResolver(IPathStatusResolver pathStatusResolver)
        {
            this.pathStatusResolver = pathStatusResolver;
        }

        public TransferPathStatus Resolve(Exception exception)
        {
            TransferPathStatus pathStatus = ResolveBasedOnException(exception);
            return this.pathStatusResolver.Resolve(pathStatus);
        }
        
		private static TransferPathStatus ResolveBasedOnException(Exception exception)
        {
            // Tests run top to bottom and the first match wins, so ArgumentNullException, which
            // derives from ArgumentException, is Fatal, and listed types get their own status
            // before the fatal helper is asked; anything unmatched ends as Failed.
            if (exception is ArgumentException)
            {
                return TransferPathStatus.Fatal;
            }

            if (exception is UnauthorizedAccessException)
            {
                return TransferPathStatus.PermissionsError;
            }

            if (exception is FileNotFoundException)
            {
                return TransferPathStatus.FileNotFound;
            }

            // fatal catch-all
            if (ExceptionHelper.IsFatalException(exception))
            {
                return TransferPathStatus.Fatal;
            }

            // recoverable catch-all
            return TransferPathStatus.Failed;
        }
    }
}
