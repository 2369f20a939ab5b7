' Stand-in for the Redemption library, working on the Outlook stand-in's in-memory mailbox.
' Contents table of a folder's items (late-bound "dimdo.sfTable"): rows of the columns asked for,
' optionally restricted by one property restriction.

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Outlook

Namespace Redemption

    ''' <summary>The raw contents table of RDOItems.RawTable: the items it lists.</summary>
    Public Class RawTable
        Private ReadOnly _Items As RDOItems

        Friend Sub New(ByVal Items As RDOItems)
            _Items = Items
        End Sub

        ''' <summary>The items as they are now.</summary>
        Friend Function GetItems() As List(Of OutlookItemBase)
            Return _Items.GetList()
        End Function
    End Class

    <ProgId("dimdo.sfTable")>
    Public Class MAPITable

        Private _Raw As RawTable
        Private _Columns As Integer() = New Integer() {}
        Private _Rows As List(Of OutlookItemBase) = Nothing
        Private _Position As Integer
        Private _Filter As TableFilter

        Public Sub New()
            _Filter = New TableFilter(Me)
        End Sub

        ''' <summary>The raw table this object reads (set from RDOItems.RawTable).</summary>
        Public Property Item As Object
            Get
                Return _Raw
            End Get
            Set(ByVal value As Object)
                _Raw = CType(value, RawTable)
                _Rows = Nothing
                _Position = 0
            End Set
        End Property

        ''' <summary>Property tags of the columns, in row order.</summary>
        Public Property Columns As Object
            Get
                Return _Columns.Cast(Of Object).ToArray()
            End Get
            Set(ByVal value As Object)
                Dim tags As New List(Of Integer)
                For Each t As Object In CType(value, Array)
                    tags.Add(PropertyMap.ParseTag(t))
                Next
                _Columns = tags.ToArray()
            End Set
        End Property

        Public ReadOnly Property Filter As TableFilter
            Get
                Return _Filter
            End Get
        End Property

        Public ReadOnly Property RowCount As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Public Sub GoToFirst()
            _Rows = Nothing
            _Position = 0
        End Sub

        ''' <summary>The row at the cursor (Object() of the column values) and moves on; Nothing past the end.</summary>
        Public Function GetRow() As Object
            If _Position >= Rows.Count Then Return Nothing
            Dim row As Object() = MakeRow(Rows(_Position))
            _Position += 1
            Return row
        End Function

        ''' <summary>Up to Count rows from the cursor on, as an Object() of rows; Nothing past the end.</summary>
        Public Function GetRows(ByVal Count As Integer) As Object
            Dim n As Integer = Math.Min(Count, Rows.Count - _Position)
            If n <= 0 Then Return Nothing
            Dim result(n - 1) As Object
            For i As Integer = 0 To n - 1
                result(i) = MakeRow(Rows(_Position + i))
            Next
            _Position += n
            Return result
        End Function

        ''' <summary>Rows are taken from the items when first read after GoToFirst or a restriction.</summary>
        Private ReadOnly Property Rows As List(Of OutlookItemBase)
            Get
                If _Rows Is Nothing Then
                    If _Raw Is Nothing Then Throw New COMException("The table has no contents.", &H80004005)
                    _Rows = _Raw.GetItems().Where(Function(i) _Filter.Matches(i)).ToList()
                End If
                Return _Rows
            End Get
        End Property

        ''' <summary>Cells of a row; a property the item lacks gives the not-found value, as MAPI tables do.</summary>
        Private Function MakeRow(ByVal Item As OutlookItemBase) As Object()
            Dim row(_Columns.Length - 1) As Object
            For c As Integer = 0 To _Columns.Length - 1
                Dim v As Object = PropertyMap.GetItemProp(Item, _Columns(c))
                If v Is Nothing Then v = PropertyMap.PropDoesNotExist
                row(c) = v
            Next
            Return row
        End Function

        Friend Sub Restricted()
            _Rows = Nothing
            _Position = 0
        End Sub

    End Class

    ''' <summary>Restriction of a MAPITable: SetKind, fill in the restriction, then Restrict.</summary>
    Public Class TableFilter
        Private ReadOnly _Table As MAPITable
        Private _Pending As RestrictionProperty
        Private _Active As RestrictionProperty

        Friend Sub New(ByVal Table As MAPITable)
            _Table = Table
        End Sub

        Public Sub Clear()
            _Pending = Nothing
            _Active = Nothing
            _Table.Restricted()
        End Sub

        Public Function SetKind(ByVal Kind As RestrictionKind) As Object
            Select Case Kind
                Case RestrictionKind.RES_PROPERTY
                    _Pending = New RestrictionProperty
                    Return _Pending
            End Select
            Throw New COMException("Restriction kind not supported: " & CInt(Kind), &H80040102)
        End Function

        ''' <summary>Applies the restriction; the table then lists only the matching items.</summary>
        Public Sub Restrict()
            _Active = _Pending
            _Table.Restricted()
        End Sub

        Friend Function Matches(ByVal Item As OutlookItemBase) As Boolean
            If _Active Is Nothing Then Return True
            Return _Active.Matches(Item)
        End Function
    End Class

    ''' <summary>Compares one property of each row with a value.</summary>
    Public Class RestrictionProperty
        Public Property ulPropTag As Integer
        Public Property relop As PropsRelop = PropsRelop.RELOP_EQ
        Public Property lpProp As Object

        Friend Function Matches(ByVal Item As OutlookItemBase) As Boolean
            Dim v As Object = PropertyMap.GetItemProp(Item, ulPropTag)
            If v Is Nothing Then Return False
            Dim c As Integer
            If TypeOf v Is String OrElse TypeOf lpProp Is String Then
                c = String.Compare(CStr(v), CStr(lpProp), StringComparison.OrdinalIgnoreCase)
            ElseIf TypeOf v Is Date Then
                c = CDate(v).CompareTo(CDate(lpProp))
            ElseIf TypeOf v Is Array Then
                c = If(PropertyMap.ToBytes(v).SequenceEqual(PropertyMap.ToBytes(lpProp)), 0, 1)
            Else
                c = CDbl(v).CompareTo(CDbl(lpProp))
            End If
            Select Case relop
                Case PropsRelop.RELOP_LT : Return c < 0
                Case PropsRelop.RELOP_LE : Return c <= 0
                Case PropsRelop.RELOP_GT : Return c > 0
                Case PropsRelop.RELOP_GE : Return c >= 0
                Case PropsRelop.RELOP_NE : Return c <> 0
            End Select
            Return c = 0
        End Function
    End Class

End Namespace
