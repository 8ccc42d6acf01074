namespace Relativity.Services.Interfaces.EventHandler
{
    using System;
    using System.Collections.Generic;
    using System.Threading.Tasks;

    using Relativity.Kepler.Services;
    using Relativity.Services.Interfaces.EventHandler.Models;

    /// <summary>Deals with attaching and detaching event handlers form object types.</summary>
    [WebService("Event Handler Manager")]
    [ServiceAudience(Audience.Public)]
    [RoutePrefix("workspace/{workspaceID:int}/objecttypes")]
    public interface IEventHandlerManager : IDisposable
    {
        /// <summary>Returns a list of event handlers attached to the associated object type.</summary>
        /// <param name="workspaceID">Id of the Workspace that we are accesing.</param>
        /// <param name="objectTypeID">Id of the Object that we are accesing.</param>
        [HttpGet]
        [Route("{objectTypeID:int}/eventhandlers")]
        Task<List<EventHandlerResponse>> GetAttachedAsync(int workspaceID, int objectTypeID);
        
        /// <summary>Attaches an event object type to event handler.</summary>
        /// <param name="workspaceID">Id of the Workspace that we are accesing.</param>
        /// <param name="objectTypeID">Id of the Object that we are accesing.</param>
        /// <param name="eventHandlerID">Identifies the event handler.</param>
        [HttpPost]
        [Route("{objectTypeID:int}/eventhandlers/{eventHandlerID:int}")]
        Task AttachAsync(int workspaceID, int objectTypeID, int eventHandlerID);

        /// <summary>Detaches an event handler from an object type.</summary>
        /// <param name="workspaceID">Id of the Workspace that we are accesing.</param>
        /// <param name="objectTypeID">Id of the Object that we are accesing.</param>
        /// <param name="eventHandlerID">Identifies the event handler.</param>
        [HttpDelete]
        [Route("{objectTypeID:int}/eventhandlers/{eventHandlerID:int}")]
        Task DetachAsync(int workspaceID, int objectTypeID, int eventHandlerID);

        /// <summary>Returns a list of event handlers available for the associated object type.</summary>
        /// <param name="workspaceID">Id of the Workspace that we are accesing.</param>
        /// <param name="objectTypeID">Id of the Object that we are accesing.</param>
        [HttpGet]
        [Route("{objectTypeID:int}/availableeventhandlers")]
        Task<List<EventHandlerResponse>> GetAvailableEventHandlersAsync(int workspaceID, int objectTypeID);
    }
}
