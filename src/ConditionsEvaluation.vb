''' <summary>
''' 条件の評価方法
''' </summary>
Public Enum ConditionsEvaluation
	''' <summary>
	''' All = 0 is the unassigned default; Any needs an explicit setting.
	''' </summary>
	All = 0
	Any = 1
End Enum
