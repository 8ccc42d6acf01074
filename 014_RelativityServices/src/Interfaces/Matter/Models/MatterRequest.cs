namespace Relativity.Services.Interfaces.Matter.Models
{
    using Relativity.Services.Interfaces.Shared;
    using Relativity.Services.Interfaces.Shared.Models;

    /// <summary>
    /// Represents the model for the Matter creation.
    /// </summary>
    public class MatterRequest
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="MatterRequest"/> class.
        /// </summary>
        public MatterRequest()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MatterRequest"/> class.
        /// </summary>
        /// <param name="response">
        /// The response to use to populate the request.
        /// </param>
        public MatterRequest(MatterResponse response)
        {
            // A secured client is left null on the request rather than copied, so nothing hidden
            // is sent back. Secured is always false at this point.
            if (!response.Client.Secured)
            {
                // A response with a null Client or Status throws here, because Secured is read
                // without a null check.
                this.Client = new Securable<ObjectIdentifier>
                                  {
                                      Secured = response.Client.Secured,
                                      Value = response.Client.Value
                                  };
            }

            // Same rule for Status: only visible values are copied.
            if (!response.Status.Secured)
            {
                this.Status = new Securable<ObjectIdentifier>
                                  {
                                      Secured = response.Status.Secured,
                                      Value = response.Status.Value
                                  };
            }

            // Name, number, keywords and notes are copied as-is; meta, actions and audit dates are
            // read-only.
            this.Name = response.Name;
            this.Number = response.Number;
            this.Keywords = response.Keywords;
            this.Notes = response.Notes;
        }

        /// <summary>
        /// Gets or sets the Cases's Client artifact ID.
        /// </summary>
        public Securable<ObjectIdentifier> Client
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the Cases's Status.
        /// </summary>
        public Securable<ObjectIdentifier> Status
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the Name of the Case.
        /// </summary>
        public string Name
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the Number of the Case.
        /// </summary>
        public string Number
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the Keywords.
        /// </summary>
        public string Keywords
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the Notes.
        /// </summary>
        public string Notes
        {
            get; set;
        }
    }
}
