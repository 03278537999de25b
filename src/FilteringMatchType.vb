''' <summary>
''' 絞込の一致方法
''' </summary>
Public Enum FilteringMatchType
	''' <summary>
	''' ExactMatch = 0 is the value an unassigned match type holds.
	''' </summary>
	ExactMatch = 0
	ForwardMatch = 1
	BackwardMatch = 2
	PartialMatch = 3
End Enum
