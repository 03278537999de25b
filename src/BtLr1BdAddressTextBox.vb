' A BtTextBox that takes its initial text from BtLr1BdAddressManager.GetBdAddress on each reset
' and keeps only the second code from scans of two 12-character alphanumeric codes joined by a
' comma.
Imports System.Text.RegularExpressions


''' <summary>
''' 各種スキャン機能などを実装したTextBoxControl
''' </summary>
''' <remarks></remarks>
Public Class BtLr1BdAddressTextBox
    Inherits BtTextBox

    Private Const ADDRESS_PATTERN As String = "[a-zA-Z0-9]{12}"
    Private Const MAC_ADDRESS_AND_BD_ADDRESS_PATTERN As String = "^[a-zA-Z0-9]{12},[a-zA-Z0-9]{12}$"
    Private Const BD_ADDRESS_INDEX As Integer = 1


    ''' <summary>
    ''' initialTextを初期化します
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Reset()
        MyBase.Reset()
        InitialText = BtLr1BdAddressManager.GetBdAddress
    End Sub

    Protected Overrides Function ExtractScanData(ByVal data As String) As String

        Dim extractedData As String = data

        If Regex.IsMatch(data, MAC_ADDRESS_AND_BD_ADDRESS_PATTERN, RegexOptions.IgnoreCase) Then

            Dim addressCollection As MatchCollection = Regex.Matches(data, ADDRESS_PATTERN)
            ' Index 1 is the second match, so "AAAAAAAAAAAA,BBBBBBBBBBBB" yields "BBBBBBBBBBBB";
            ' any other input passes through unchanged.
            extractedData = addressCollection(BD_ADDRESS_INDEX).Value

        End If

        Return extractedData

    End Function

End Class
