' Keeps IComponent references in an ordered list: Add appends even duplicates, Remove drops only
' the first equal entry, and Components exposes the live list itself.
Imports System.ComponentModel

Public Class BtComponentContainer

    Private _components As New List(Of IComponent)

    Public ReadOnly Property Components() As IEnumerable(Of IComponent)
        Get
            Return _components
        End Get
    End Property

    Public Sub Add(ByVal component As IComponent)
        _components.Add(component)
    End Sub

    Public Sub Remove(ByVal component As IComponent)
        _components.Remove(component)
    End Sub

End Class
