''' <summary>
''' A single shared instance. The private constructor forces callers to go through GetInstance.
''' </summary>
Public Class CurrentDateCollationTarget
    Implements ICollationTarget

    Private Shared _instance As CurrentDateCollationTarget

    Public Event DataInput As EventHandler(Of DataInputEventArgs) Implements ICollationTarget.DataInput

    ''' <summary>
    ''' Never a tab stop; assignments are ignored.
    ''' </summary>
    Public Property TabStop As Boolean Implements ICollationTarget.TabStop
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Public Event FocusTransitionRequested As EventHandler(Of FocusCancelEventArgs) Implements ICollationTarget.FocusTransitionRequested

    Public Event ComparisonValueCountUpdated As EventHandler Implements ICollationTarget.ComparisonValueCountUpdated


    Public Shared Function GetInstance() As CurrentDateCollationTarget
        ' Created on first use and reused for every later call.
        If IsNothing(_instance) Then
            _instance = New CurrentDateCollationTarget()
        End If
        Return _instance
    End Function

    Private Sub New()

    End Sub

    ''' <summary>
    ''' The index is ignored. Today (the terminal clock) is read on every call, so the value changes after midnight.
    ''' </summary>
    Public Function GetCollationValue(ByVal index As Integer) As Object Implements ICollationTarget.GetCollationValue
        Return Today
    End Function

    ''' <summary>
    ''' Always returns exactly one element, whatever the index.
    ''' </summary>
    Public Function GetAllCollationValues(ByVal index As Integer) As List(Of Object) Implements ICollationTarget.GetAllCollationValues
        Dim list = New List(Of Object)
        list.Add(GetCollationValue(0))
        Return list
    End Function

    ''' <summary>
    ''' The value is not entered by the user, so there is nothing to add, remove or clear.
    ''' </summary>
    Public Sub AddCollationValue() Implements ICollationTarget.AddCollationValue

    End Sub

    Public Sub RemoveCollationValue(ByVal rowIndex As Integer) Implements ICollationTarget.RemoveCollationValue

    End Sub

    Public Sub ClearCollationValue() Implements ICollationTarget.ClearCollationValue

    End Sub


    ''' <summary>
    ''' Implements the interface event under another name. The shown code never raises it.
    ''' </summary>
    Private Event CollationCountInitialized As EventHandler Implements ICollationTarget.CollationCountInitialized

    ''' <summary>
    ''' No input control backs this target.
    ''' </summary>
    Public Function GetCollationInputControl(ByVal index As Integer) As Control Implements ICollationTarget.GetCollationInputControl

        Return Nothing

    End Function

End Class
