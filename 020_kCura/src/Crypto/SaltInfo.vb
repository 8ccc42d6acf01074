Namespace Crypto

	''' <summary>
	''' Plain data holder for BCrypt salt details with no logic, so the code that fills it decides
	''' which fields are meaningful.
	''' </summary>
	<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
	Public Class SaltInfo

		'Indicates if we have a valid BCrypt salt.
		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public IsValidBCryptSalt As Boolean = False

		''' <summary>
		''' If never assigned, this field holds Empty, the enum's first member, with value 0.
		''' </summary>
		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public SaltStatus As ErrorStatus

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Version As Integer = 0 '2a

		''' <summary>
		''' Holds the null character until a revision is assigned.
		''' </summary>
		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Revision As Char = vbNullChar

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Rounds As Integer = 0

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Enum ErrorStatus
			Empty
			InvalidVersion
			InvalidRevision
			NoSaltRoundsSpecified
			Unknown
		End Enum

	End Class

End Namespace
