''' <summary>
''' 絞込の判定モード
''' </summary>
Public Enum FilterDeterminationMode
	''' <summary>
	''' All = 0 is the unassigned default; Either must be set explicitly.
	''' </summary>
	All = 0
	Either = 1
End Enum
