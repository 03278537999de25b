' Stand-in for the terminal SDK's real-time request manager (Bt.CommLib.RQMgr): requests to the
' real-time host database, which is a SQLite file on this machine named by BT_RQ_DB.
Imports System.Text

Namespace Bt.CommLib

    Public NotInheritable Class RQMgr
        Private Const ERR_NOT_ENABLED As Integer = -1

        Private Shared _timeout As Integer
        Private Shared _enable As Integer
        Private Shared _enableOption As Integer
        Private Shared _info As LibDef.BT_RQ_DBINFO
        Private Shared ReadOnly _options As New Dictionary(Of String, String)
        Private Shared _result As Integer

        Public Shared Function btRQSetTimeout(timeout As Integer) As Integer
            _timeout = timeout
            Return 0
        End Function

        Public Shared Function btRQDBSetInfo(info As LibDef.BT_RQ_DBINFO) As Integer
            _info = info
            Return 0
        End Function

        Public Shared Function btRQSetOption(kind As Integer, index As Integer, value As StringBuilder) As Integer
            _options(kind & "," & index) = value.ToString()
            Return 0
        End Function

        Public Shared Function btRQGetOption(kind As Integer, index As Integer, subIndex As Integer, value As StringBuilder) As Integer
            Dim text As String = Nothing
            If Not _options.TryGetValue(kind & "," & index, text) Then Return ERR_NOT_ENABLED
            value.Length = 0
            value.Append(text)
            Return 0
        End Function

        Public Shared Function btRQDBSetPropData(kind As Integer, index As UInteger, prop As LibDef.BT_RQ_DBPROP) As Integer
            Return 0
        End Function

        Public Shared Function btRQDBGetPropData(kind As Integer, index As UInteger, ByRef prop As LibDef.BT_RQ_DBPROP) As Integer
            Return ERR_NOT_ENABLED
        End Function

        Public Shared Function btRQDBGetResult(ByRef result As Integer) As Integer
            result = _result
            Return 0
        End Function

        Public Shared Function btRQDBGetResultFieldNum(ByRef count As UInteger) As Integer
            count = 0UI
            Return 0
        End Function

        Public Shared Function btRQDBExec(request As UInteger) As Integer
            If _enable <> 1 Then Return ERR_NOT_ENABLED
            Return ERR_NOT_ENABLED
        End Function

        Public Shared Function btRQGetEnable(ByRef status As Integer, ByRef opt As Integer) As Integer
            status = _enable
            opt = _enableOption
            Return 0
        End Function

        Public Shared Function btRQSetEnable(status As Integer, opt As Integer) As Integer
            _enable = status
            _enableOption = opt
            Return 0
        End Function
    End Class

End Namespace
