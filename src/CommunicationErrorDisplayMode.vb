''' <summary>
''' 通信エラーの表示モード
''' </summary>
Public Enum CommunicationErrorDisplayMode
	''' <summary>
	''' TerminalSetting = 0 is the default for an unassigned setting.
	''' </summary>
	TerminalSetting = 0
	Always = 1
	WithoutLinkLost = 2
	Never = 3
End Enum
