''' <summary>
''' ブザー音量
''' </summary>
Public Enum BuzzerVolume
	''' <summary>
	''' The values rise with loudness. Off = 0 is the unassigned default.
	''' </summary>
	Off = 0
	Small = 1
	Medium = 2
	Big = 3
End Enum
