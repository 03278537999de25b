''' <summary>
''' データの寄せ方向
''' </summary>
Public Enum DataAlign
	''' <summary>
	''' Left = 0 is the value an unassigned DataAlign variable takes.
	''' </summary>
	Left = 0
	Right = 1
End Enum
