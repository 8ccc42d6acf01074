' Enumerates credential kinds, with Unknown as the zero default value.
#If EnumsOnly = "" Then
#End If

Public Enum CredentialType

	Unknown = 0
	Aspera = 1
	Azure = 2
	Container = 3
	AFS = 4
	AsperaNode = 5
	FileAccess = 6
	LegalHoldCustodianSetting = 7

End Enum

#If EnumsOnly = "" Then

#End If
