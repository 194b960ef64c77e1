''' <summary>
''' Typed list of ParameterControl entries built on CollectionBase: every member forwards to the
''' inherited List, so indexing, ordering and insertion behave as in that list, and Item casts each
''' stored element back to ParameterControl.
''' </summary>
Public Class ParameterControlCollection
    Inherits System.Collections.CollectionBase
    Public Sub New()
    End Sub
    Public Default Property Item(ByVal index As Int32) As ParameterControl
        Get
            Return CType(List(index), ParameterControl)
        End Get
        Set(ByVal Value As ParameterControl)
            List(index) = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the zero-based index where the entry was placed; the ByRef argument is never
    ''' reassigned.
    ''' </summary>
    Public Function Add(ByRef value As ParameterControl) As Int32
        Return List.Add(value)
    End Function
    Public Function IndexOf(ByVal value As ParameterControl) As Int32
        Return List.IndexOf(value)
    End Function
    Public Sub Insert(ByVal index As Int32, ByVal value As ParameterControl)
        List.Insert(index, value)
    End Sub
    Public Sub Remove(ByVal value As ParameterControl)
        List.Remove(value)
    End Sub
    Public Function Contains(ByVal value As ParameterControl) As Boolean
        Return (List.Contains(value))
    End Function
End Class
