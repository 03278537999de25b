''' <summary>
''' 照合パターン
''' </summary>
Public Enum CollationPattern
	''' <summary>
	''' OneToOne = 0 is the value an unassigned variable holds.
	''' </summary>
	OneToOne = 0
	OneToN = 1
	NToN = 2
End Enum
