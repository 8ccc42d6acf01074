/*
 * Extends the request envelope with an optional "cancel" block that holds a request id and a
 * ticket id. The single-argument constructor leaves Cancel null, and the three-argument one builds
 * it from the two Guids.
 */
using System;
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    [JsonObject(MemberSerialization.OptIn)]
    internal class FileShareMessageWithCancel<T> : FileShareMessage<T>
    {
        internal FileShareMessageWithCancel(T request)
            : base(request)
        {
        }

        internal FileShareMessageWithCancel(T request, Guid requestId, Guid ticketId)
            : base(request)
        {
            this.Cancel = new CancelDto(requestId, ticketId);
        }

        [JsonProperty(PropertyName = "cancel")]
        public CancelDto Cancel { get; private set; }
    }
    
    internal class CancelDto
    {
        /// <summary>
        /// Both ids are set only here, and the private setters keep callers from changing them
        /// later.
        /// </summary>
        public CancelDto(Guid requestId, Guid ticketId)
        {
            this.RequestId = requestId;
            this.TicketId = ticketId;
        }

        [JsonProperty(PropertyName = "RequestId")]
        public Guid RequestId { get; private set; }

        [JsonProperty(PropertyName = "TicketId")]
        public Guid TicketId { get; private set; }
    }
}
