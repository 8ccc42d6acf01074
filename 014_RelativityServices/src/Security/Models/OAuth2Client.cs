using System;
using System.Collections.Generic;
using System.Linq;

namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// OAuth2 Client representation.
    /// </summary>
    public class OAuth2Client
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="OAuth2Client" /> class.
        /// </summary>
        public OAuth2Client()
        {
            this.RedirectUris = new List<Uri>();
            this.Scopes = new List<string>();
        }

        /// <summary>
        /// Gets or sets the time in minutes of access token lifetime.
        /// </summary>
        public int AccessTokenLifetimeInMinutes { get; set; }

        /// <summary>
        /// Gets or sets the name of OAuth application.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the description of OAuth application.
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether OAuth2 Client is enabled or not enabled.
        /// </summary>
        public bool Enabled { get; set; }

        /// <summary>
        /// Gets or sets the flow type of Client.
        /// </summary>
        public OAuth2Flow Flow { get; set; }

        /// <summary>
        /// Gets or sets the identifier client. It could be a GUID formatted. 
        /// </summary>
        public string Id { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether OAuth2 Client is designed for system use.
        /// </summary>
        public bool IsSystem { get; set; }

        /// <summary>
        /// Gets or sets the list of redirectUris.
        /// </summary>
        public IList<Uri> RedirectUris { get; set; }

        /// <summary>
        /// Gets or sets the secret key of OAuth Client. 
        /// </summary>
        public string Secret { get; set; }

        /// <summary>
        /// Gets the list of authorized scopes.
        /// </summary>
        public IList<string> Scopes { get; private set; }

        /// <summary>
        /// Gets or sets the context user that resources will be accessed when OAuth Client is used.
        /// </summary>
        public int? ContextUser { get; set; }

        /// <summary>
        /// Overriden equals operator.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null || this.GetType() != obj.GetType())
            {
                return false;
            }

            OAuth2Client other = (OAuth2Client)obj;

            // Equality covers every property, including Secret and the order of redirect URIs and
            // scopes. SequenceEqual throws if either list is null on either side.
            if (other.AccessTokenLifetimeInMinutes == this.AccessTokenLifetimeInMinutes &&
                string.Equals(other.Description, this.Description) &&
                other.Enabled == this.Enabled &&
                other.Flow == this.Flow &&
                string.Equals(other.Id, this.Id) &&
                other.IsSystem == this.IsSystem &&
                string.Equals(other.Name, this.Name) &&
                string.Equals(other.Secret, this.Secret) &&
                other.ContextUser == this.ContextUser &&
                other.RedirectUris.SequenceEqual(this.RedirectUris) &&
                other.Scopes.SequenceEqual(this.Scopes))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Gets the hash code.
        /// </summary>
        public override int GetHashCode()
        {
            // Mixes fields by multiplying by 397 and xoring; the int arithmetic wraps on overflow.
            // The list hashes combine the element hashes in order, matching the sequence
            // comparison in Equals.
            return (((((((((this.AccessTokenLifetimeInMinutes * 397 ^ (this.Description != null ? this.Description.GetHashCode() : 0)) * 397 ^ 
                this.Enabled.GetHashCode()) * 397 ^ 
                this.Flow.GetHashCode()) * 397 ^ 
                (this.Id != null ? this.Id.GetHashCode() : 0)) * 397 ^ 
                this.IsSystem.GetHashCode()) * 397 ^ 
                (this.Name != null ? this.Name.GetHashCode() : 0)) * 397 ^ 
                (this.Secret != null ? this.Secret.GetHashCode() : 0)) * 397 ^ 
                (this.ContextUser.HasValue ? this.ContextUser.GetHashCode() : 0)) * 397 ^ 
                (this.RedirectUris != null ? this.RedirectUris.Aggregate(0, (h, u) => h * 397 ^ (u != null ? u.GetHashCode() : 0)) : 0)) * 397 ^ 
                (this.Scopes != null ? this.Scopes.Aggregate(0, (h, s) => h * 397 ^ (s != null ? s.GetHashCode() : 0)) : 0);
        }       
    }
}
