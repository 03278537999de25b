''' <summary>
''' 数量入力項目
''' </summary>
Public Enum InputItemNumberData
	''' <summary>
	''' The values 0 to 2 follow the zero-based order of the three boxes.
	''' </summary>
	QuantityTextBox1 = 0
	QuantityTextBox2 = 1
	QuantityTextBox3 = 2
End Enum
