''' <summary>
''' Holds a Bluetooth device address as a string that is fixed at construction.
''' </summary>
Public Class BluetoothDevice

    Private ReadOnly _bdAddress As String

    'Property
    Public ReadOnly Property BdAddress() As String
        Get
            Return _bdAddress
        End Get
    End Property

    Public Sub New(bdAddress As String)
        _bdAddress = bdAddress
    End Sub
End Class
