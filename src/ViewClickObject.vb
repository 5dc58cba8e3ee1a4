' Holds event data with a cancel flag and a string value, plus a typed list of click objects that
' stamps each object with an ID as it is added or inserted. Add skips objects already in the list,
' Insert does not, and Remove ignores bad indexes.
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Forms
Imports UtilCSharp

Partial Public Class ViewClickEventArgs
    Inherits EventArgs
    Private _Cancel As Boolean = False
    Private _Value As String
    Public Property Cancel() As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal Value As Boolean)
            _Cancel = Value
        End Set
    End Property
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal Value As String)
            _Value = Value
        End Set
    End Property
End Class

<DefaultProperty("Item")> _
Public Class ViewClickObjectList
    Inherits CollectionBase
    Default Public Property Item(ByVal index As Integer) As IViewClickObject
        Get
            Return CType(List(index), IViewClickObject)
        End Get
        Set(ByVal Value As IViewClickObject)
            List(index) = Value
        End Set
    End Property
    ''' <summary>
    ''' The ID is set before the duplicate check, so an object already in the list gets the new ID
    ''' but is not added a second time.
    ''' </summary>
    Public Sub Add(ByVal obj As IViewClickObject, ByVal ID As String)
        obj.ID = ID
        If Not List.Contains(obj) Then
            List.Add(obj)
        End If
    End Sub
    ''' <summary>
    ''' Unlike Add, this does no duplicate check, so the same object can end up in the list twice.
    ''' </summary>
    Public Sub Insert(ByVal Index As Integer, ByVal Obj As IViewClickObject, ByVal ID As String)
        Obj.ID = ID
        List.Insert(Index, Obj)
    End Sub
    Public Sub Remove(ByVal Index As Integer)
        ' An index out of range raises inside RemoveAt and is swallowed, so nothing is removed and
        ' the caller gets no error.
        Try
            List.RemoveAt(Index)
        Catch
        End Try
    End Sub
End Class
