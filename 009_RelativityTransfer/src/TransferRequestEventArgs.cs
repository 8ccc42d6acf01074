/*
 * Immutable event payload that pairs a transfer request with its status; both values are fixed by
 * the constructor.
 */
using System;

namespace Relativity.Transfer
{
    public class TransferRequestEventArgs : EventArgs
    {
        public TransferRequestEventArgs(ITransferRequest request, TransferRequestStatus status)
        {
            Request = request;
            Status = status;
        }

        public ITransferRequest Request { get; }

        public TransferRequestStatus Status { get; }
    }
}
