using System.Collections.Generic;

namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// Response of the user creation and invitation process.
    /// </summary>
    public class BulkInvitationResponse
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="BulkInvitationResponse" /> class.
        /// </summary>
        public BulkInvitationResponse(bool success, List<UserInviteError> errors)
        {
            // The list is copied, so later changes to the caller's list do not show here. A null
            // list throws inside the List constructor.
            this.Success = success;
            this.Errors = new List<UserInviteError>(errors);
        }

        /// <summary>
        /// Gets a value indicating whether user creation and invitation was successful
        /// </summary>
        public bool Success { get; private set; }

        /// <summary>
        /// Gets a list of user invitation errors.
        /// </summary>
        public List<UserInviteError> Errors { get; private set; }
    }
}
