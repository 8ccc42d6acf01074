/*
 * Carries password login settings as auto-properties, with no checks or defaults beyond each
 * type's default value.
 */
using System;

namespace Relativity.Services.Security.Models
{
	public class PasswordMethod
	{
		public string Email { get; set; }

		public int InvalidLoginAttempts { get; set; }

		public bool IsEnabled { get; set; }

		public bool MustResetPasswordOnNextLogin { get; set; }

		public bool UserCanChangePassword { get; set; }

		public int PasswordExpirationInDays { get; set; }

		/// <summary>
		/// Set independently; nothing here derives it from PasswordExpirationInDays.
		/// </summary>
		public DateTime PasswordExpires { get; set; }

		public string TwoFactorInfo { get; set; }

		public TwoFactorMode TwoFactorMode { get; set; }
	}
}
