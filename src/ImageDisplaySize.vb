''' <summary>
''' 画像の表示サイズ
''' </summary>
Public Enum ImageDisplaySize
	''' <summary>
	''' Original = 0 is the value an unassigned size setting takes.
	''' </summary>
	Original = 0
	Uniform = 1
	Fill = 2
End Enum
