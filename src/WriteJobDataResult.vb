Imports App

''' <summary>
''' 処理結果スコアボード書き込み結果オブジェクトクラス
''' </summary>
Public Structure WriteJobDataResult

	''' <summary>
	''' 成否
	''' </summary>
	Public IsSuccess As Boolean

	''' <summary>
	''' 書き込んだロケーション
	''' </summary>
	Public WriteLocation As Enums.DataLocation

	''' <summary>
	''' Bt_WorkData上でSentData = 1を付与するBt_JobDataのRowIDの最大値
	''' </summary>
	Public SentDataMaxRowId As Integer

	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <param name="isSuccess">成否</param>
	Public Sub New(isSuccess As Boolean)
		' This form assumes the local location and uses -1 as the RowID, meaning no maximum was
		' given.
		Me.IsSuccess = isSuccess
		Me.WriteLocation = Enums.DataLocation.Local
		Me.SentDataMaxRowId = -1
	End Sub

	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <param name="isSuccess">成否</param>
	''' <param name="writeLocation">書き込んだロケーション</param>
	''' <param name="sentDataMaxRowId">Bt_WorkData上でSentData = 1を付与するBt_JobDataのRowIDの最大値</param>
	Public Sub New(isSuccess As Boolean, writeLocation As Enums.DataLocation, sentDataMaxRowId As Integer)
		Me.IsSuccess = isSuccess
		Me.WriteLocation = writeLocation
		Me.SentDataMaxRowId = sentDataMaxRowId
	End Sub

End Structure
