''' <summary>
''' Userマスタに関する、ユーザーが定義したキー項目の情報を保持するクラスです
''' </summary>
''' <remarks></remarks>
Public Class UserMasterDataInformation

	''' <summary>
	''' Userマスタに登録できる項目キーの最大出現件数
	''' </summary>
	Private Const MAX_ITEM_KEY_NUM As Integer = 4

	''' <summary>
	''' Userマスタのテーブル名
	''' </summary>
	Private _userMasterTableName As String = String.Empty

	''' <summary>
	''' Userマスタのテーブル名
	''' </summary>
	Public Property UserMasterTableName As String
		Get
			' Starts as String.Empty until a caller sets it.
			Return _userMasterTableName
		End Get
		Set(value As String)
			_userMasterTableName = value
		End Set
	End Property

	''' <summary>
	''' Userマスタ上の伝票キーフィールドの識別インデックス
	''' </summary>
	Private _voucherFieldIndex As Integer = -1

	''' <summary>
	''' Userマスタ上の伝票キーフィールドの識別インデックス
	''' </summary>
	Public Property VoucherFieldIndex As Integer
		Get
			' The setter accepts any integer without a range check.
			Return _voucherFieldIndex
		End Get
		Set(value As Integer)
			_voucherFieldIndex = value
		End Set
	End Property

	''' <summary>
	''' Userマスタ上の項目キーフィールドの識別インデックス
	''' </summary>
	Private ReadOnly _itemKeysFieldIndex(MAX_ITEM_KEY_NUM - 1) As Integer

	''' <summary>
	''' 項目キーフィールドの識別インデックス
	''' </summary>
	Default Public Property ItemKeysFieldIndex(index As Integer) As Integer
		Get
			' Valid indexes are 0 to MAX_ITEM_KEY_NUM - 1, that is 0 to 3. Any other index throws
			' IndexOutOfRangeException in both get and set.
			Return _itemKeysFieldIndex(index)
		End Get
		Set(value As Integer)
			_itemKeysFieldIndex(index) = value
		End Set
	End Property

	''' <summary>
	''' Userマスタ上の受注数フィールドの識別インデックス
	''' </summary>
	Private _orderNumFieldIndex As Integer = -1

	''' <summary>
	''' Userマスタ上の受注数フィールドの識別インデックス
	''' </summary>
	Public Property OrderNumFieldIndex As Integer
		Get
			Return _orderNumFieldIndex
		End Get
		Set(value As Integer)
			_orderNumFieldIndex = value
		End Set
	End Property

	''' <summary>
	''' Userマスタ上の処理数フィールドの識別インデックス
	''' </summary>
	Private _processedNumFieldIndex As Integer = -1

	''' <summary>
	''' Userマスタ上の処理数フィールドの識別インデックス
	''' </summary>
	Public Property ProcessedNumFieldIndex As Integer
		Get
			' Starts at -1 like the voucher and order fields.
			Return _processedNumFieldIndex
		End Get
		Set(value As Integer)
			_processedNumFieldIndex = value
		End Set
	End Property

	''' <summary>
	''' Gives each of the four item key slots the same -1 starting value as the scalar index fields.
	''' Without this loop the array would start at 0.
	''' </summary>
	Public Sub New()
		For index As Integer = 0 To MAX_ITEM_KEY_NUM - 1
			Me._itemKeysFieldIndex(index) = -1
		Next
	End Sub

End Class
