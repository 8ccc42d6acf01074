/*
 * Carries password policy values as plain auto-properties, with no checks or defaults beyond each
 * type's default value.
 */
namespace Relativity.Services.Security.Models
{
	public class PasswordProvider
	{
		public string Name { get; set; }
		
		public bool IsEnabled { get; set; }

		/// <summary>
		/// Nothing here relates this to MaximumPasswordLength, so callers must keep the minimum not
		/// above the maximum.
		/// </summary>
		public int MinimumPasswordLength { get; set; }

		public int MaximumPasswordLength { get; set; }

		public int MaximumPasswordAgeInDaysDefaultValue { get; set; }

		public bool UsersCanChangePasswordDefaultValue { get; set; }

		public bool AllowEmailPasswordRecovery { get; set; }

		public int PasswordRecoveryRequestLimit { get; set; }

		public int MaximumPasswordHistory { get; set; }

		public int MaximumInvalidLoginAttempts { get; set; }

		public int AdditionalWorkFactor { get; set; }
	}
}
