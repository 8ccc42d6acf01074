using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Security.Permissions;
using System.Security.Claims;

namespace Relativity.Services.Security.Models
{
	/// <summary>
	/// Represents a Relativity OpenID Connect authentication provider.
	/// https://openid.net/
	/// </summary>
	[Serializable]
	public class OpenIDConnectProvider : ISerializable
	{
		/// <summary>
		/// Gets or sets the name for the new OpenID Connect authentication provider.
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the description of the new OpenID Connect authentication provider.
		/// </summary>
		public string Description { get; set; }

		/// <summary>
		/// Gets or sets the boolean value indicating whether the newly created OpenID Connect authentication provider is enabled.
		/// </summary>
		public bool IsEnabled { get; set; }

		/// <summary>
		/// Gets or sets the boolean value indicating whether the OpenID Connect authentication providers will be displayed on the login page.
		/// </summary>
		public bool DisplayOnLoginPage { get; set; }

		/// <summary>
		/// Gets or sets the caption for OpenID Connect authentication provider on the login page.
		/// </summary>
		public string Caption { get; set; }

		/// <summary>
		/// Gets or sets the OpenID Connect client id. The identification code that the authorization server issues to identify the Relativity client.
		/// </summary>
		public string ClientId { get; set; }

		/// <summary>
		/// Gets or sets the OpenID Connect client secret. The identification code that out of band authorization server issues to identify the Relativity client securely.
		/// </summary>
		public string ClientSecret { get; set; }

		/// <summary>
		/// Gets or sets the OpenID Connect authority URL. An OpenID Connect authorization endpoint, as specified by an OpenID Connect issuer. The IssuerUri is an HTTPS identifier. The authorization server is located by appending the path ".well-known/openid-configuration" to the base URL.
		/// Scheme and host are required, port, path, and query components are optional.
		/// </summary>
		public Uri Authority { get; set; }

		/// <summary>
		/// Gets or sets the OAuth20 flow for this OpenID Connect authentication client provider.
		/// </summary>
		public OAuth2Flow Flow { get; set; }

		/// <summary>
		/// Gets or sets the OpenID Connect client redirect URI. The final redirect URL dynamically determined by the current runtime parameters.
		/// Scheme and host are required, port, path, and query components are optional.
		/// </summary>
		public Uri RedirectUri { get; set; }

		/// <summary>
		/// Gets or sets the type of claim are to be used as subject for authentication in Relativity.
		/// </summary>
		/// <value>
		/// The type of the subject claim <see cref="ClaimTypes" />.
		/// </value>
		public string SubjectClaimType { get; set; }

		// Encapsulated list to ensure OpenID Connect scopes assignment consistency.
		private List<string> _scopes { get; set; }

		/// <summary>
		/// Gets or sets the OpenID Connect scopes that are perform in authentication.
		/// Minimal scope value is 'openid'.
		/// </summary>
		/// <value>
		/// The scopes.
		/// </value>
		public IReadOnlyCollection<string> Scopes {
			// The getter returns a read-only view of the live list, so later AddScope or
			// RemoveScope calls show through it. A null assignment is ignored rather than clearing
			// the scopes.
			get => _scopes.AsReadOnly(); set
			{ if (value != null) { SetScopes(value); } }
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="OpenIDConnectProvider"/> class - configured for default runtime.
		/// Default scope is at least for successful OpenID Connect authentication.
		/// </summary>
		public OpenIDConnectProvider()
		{
			// Every instance starts with "openid"; ClearScopes restores it and RemoveScope refuses
			// to take it out, so the list never lacks it.
			_scopes = new List<string>() { "openid" };
		}

		#region "Manage scopes"
		// OpenID Connect scopes' manipulation methods.

		/// <summary>
		/// Adds the scope to the internal collection of the scopes used in the OpenID Connect provider.
		/// Eliminates 'duplicated scope'.
		/// </summary>
		/// <param name="scope">The scope to be added.</param>
		public void AddScope(string scope)
		{
			// Eliminate duplicates, skip for empty.
			if (!string.IsNullOrEmpty(scope) && (!ContainsScope(scope)))
			{
				// Scopes keep the case and order of first insertion, and a later "OPENID" is
				// dropped because "openid" already matches ignoring case.
				_scopes.Add(scope);
			}
		}

		/// <summary>
		/// Adds scopes to the internal collection of the scopes used in the OpenID Connect provider.
		/// </summary>
		/// <param name="scopes">The scopes to be added.</param>
		public void AddScopesRange(IEnumerable<string> scopes)
		{
			if (scopes != null)
			{
				foreach (var scope in scopes)
				{
					AddScope(scope);
				}
			}
		}

		/// <summary>
		/// Determines whether the specified scope is in collection of the scopes used in the OpenID Connect provider.
		/// </summary>
		/// <param name="scope">The scope.</param>
		/// <returns>true if the specified scope is in collection of the scopes used in the OpenID Connect provider; otherwise false.</returns>
		public bool ContainsScope(string scope)
		{
			// Case insensitive comparison. Skips empty, not compared.
			return !string.IsNullOrEmpty(scope) && _scopes.Any(s => s.Equals(scope, StringComparison.InvariantCultureIgnoreCase));
		}

		/// <summary>
		/// Removes the scope if exists from the internal collection of the scopes used in the OpenID Connect provider.
		/// </summary>
		/// <param name="scope">The scope.</param>
		/// <returns>true if the specified scope is in collection of the scopes used in the OpenID Connect provider; otherwise false.</returns>
		public bool RemoveScope(string scope)
		{
			// Skips empty, not removed. OpenID Connect requires 'openid' scope to retrieve Idp JSON Web Token.
			return !string.IsNullOrEmpty(scope) && (!scope.Equals("openid")) && _scopes.Remove(scope);
		}

		/// <summary>
		/// Gets the scopes of the OpenID Connect provider.
		/// </summary>
		/// <returns>The scopes of the OpenID Connect provider.</returns>
		public IList<string> GetScopes()
		{
			// Hands out a copy, so callers can edit the result without touching this provider's
			// scopes.
			return new List<string>(_scopes);
		}

		/// <summary>
		/// Sets the scopes used in the OpenID Connect provider.
		/// </summary>
		/// <param name="scopes">The scopes.</param>
		public void SetScopes(IEnumerable<string> scopes)
		{
			if (scopes != null)
			{
				ClearScopes();
				AddScopesRange(scopes);
			}
		}

		/// <summary>
		/// Clears the scopes list, by keeping the minimal 'openid' scope.
		/// </summary>
		public void ClearScopes()
		{
			// Re-adds "openid" right after clearing, so SetScopes({"email"}) yields "openid
			// email", never just "email".
			_scopes.Clear();
			_scopes.Add("openid");
		}
		#endregion

		/// <summary>
		/// Initializes a new instance of the <see cref="OpenIDConnectProvider" /> class.
		/// </summary>
		/// <param name="info">The info.</param>
		/// <param name="context">The context.</param>
		protected OpenIDConnectProvider(SerializationInfo info, StreamingContext context)
			: this()
		{
			// Entries are read by name in any order and unknown names are skipped, so older or
			// newer payloads with extra or missing fields still load.
			var enumerator = info.GetEnumerator();
			while (enumerator.MoveNext())
			{
				var serializationEntry = enumerator.Current;
				switch (serializationEntry.Name)
				{
					case "Name":
						this.Name = info.GetString("Name");
						break;
					case "Description":
						this.Description = info.GetString("Description");
						break;
					case "IsEnabled":
						this.IsEnabled = info.GetBoolean("IsEnabled");
						break;
					case "DisplayOnLoginPage":
						this.DisplayOnLoginPage = info.GetBoolean("DisplayOnLoginPage");
						break;
					case "Caption":
						this.Caption = info.GetString("Caption");
						break;
					case "ClientId":
						this.ClientId = info.GetString("ClientId");
						break;
					case "ClientSecret":
						this.ClientSecret = info.GetString("ClientSecret");
						break;
					case "Authority":
						var authority = info.GetString("Authority");
						// Authority and RedirectUri may be absent or empty in the payload; they
						// then stay null instead of failing in the Uri constructor.
						if (!string.IsNullOrEmpty(authority))
						{
							this.Authority = new Uri(authority);
						}
						break;
					case "Flow":
						this.Flow = OAuth2FlowHelper.GetOAuth2FlowByDescription(info.GetString("Flow"));
						break;
					case "RedirectUri":
						var redirectUri = info.GetString("RedirectUri");
						if (!string.IsNullOrEmpty(redirectUri))
						{
							this.RedirectUri = new Uri(redirectUri);
						}
						break;
					case "SubjectClaimType":
						this.SubjectClaimType = info.GetString("SubjectClaimType");
						break;
					case "Scopes":
						var scopes = info.GetString("Scopes");
						// Scopes travel as one space-separated string; splitting "openid  email"
						// yields an empty entry, which AddScope skips, and "openid" is merged with
						// the one the constructor already added.
						this.AddScopesRange(scopes.Split(' '));
						break;
					default:
						break;
				}
			}
		}
        
		/// <summary>
        /// Retrieves data to be serialized.
        /// </summary>
        /// <param name="info">The info.</param>
        /// <param name="context">The context.</param>
        [SecurityPermission(SecurityAction.Demand, SerializationFormatter = true)]
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Null strings are written as empty so the receiving side always finds a string entry.
			info.AddValue("Name", string.IsNullOrEmpty(this.Name) ? string.Empty : Name);
			info.AddValue("Description", string.IsNullOrEmpty(this.Description) ? string.Empty : Description);
			info.AddValue("IsEnabled", this.IsEnabled);
			info.AddValue("DisplayOnLoginPage", this.DisplayOnLoginPage);
			info.AddValue("Caption", string.IsNullOrEmpty(this.Caption) ? string.Empty : Caption);

			info.AddValue("ClientId", string.IsNullOrEmpty(this.ClientId) ? string.Empty : ClientId);
			info.AddValue("ClientSecret", string.IsNullOrEmpty(this.ClientSecret) ? string.Empty : ClientSecret);

			// The URIs are written only when set, matching the reader that leaves them null when
			// the entry is missing.
			if (this.Authority != default)
			{
				info.AddValue("Authority", Authority.AbsoluteUri);
			}
			if (this.RedirectUri != default)
			{
				info.AddValue("RedirectUri", RedirectUri.AbsoluteUri);
			}

			// Flow is written by its description, the text OAuth2FlowHelper reads it back by.
			info.AddValue("Flow", ((System.ComponentModel.DescriptionAttribute)typeof(OAuth2Flow).GetField(this.Flow.ToString()).GetCustomAttributes(typeof(System.ComponentModel.DescriptionAttribute), false)[0]).Description);
			info.AddValue("SubjectClaimType", string.IsNullOrEmpty(this.SubjectClaimType) ? string.Empty : SubjectClaimType);
			// Joined with a single space to match the Split(' ') in the deserializing constructor;
			// a scope holding a space would come back as two.
			info.AddValue("Scopes", string.Join(" ", _scopes));
		}	
	}
}
