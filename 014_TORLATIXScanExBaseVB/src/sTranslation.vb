' Pairs a lookup key with its translated text as a plain value structure.
Imports TORLATIX.Tech.CS

Public Structure sTranslation
	Public key As String
	Public translation As String
End Structure
