' Keeps a session's OutlookItem objects in a one-based, string-keyed Collection, with flags the
' items consult and raise. OutlookItem reads IsStart to skip undo recording during loading and
' sets Changed when its categories change; SaveChanges then saves each changed item and clears the
' flag.
Imports Microsoft.Office.Interop.Outlook

Friend Class OutlookItems

#Region " Constructor "
    Public Sub New()
    End Sub
#End Region

#Region " Methods "
    Friend Function Add(ByVal EntryID As String, ByVal StoreID As String, ByVal Subject As String, ByVal Folder As String, ByVal MessageClass As String, ByVal DateTime As Nullable(Of Date)) As OutlookItem
        ' The generated key becomes both the item's ID and its collection key, so Item(ID) finds
        ' it again.
        Dim sKey As String = PrideTorOutlook.GetNextKey
        Dim Item As New OutlookItem(sKey, EntryID, StoreID, Folder, Subject, MessageClass, DateTime)
        Me._List.Add(Item, sKey)
        Return Item
    End Function
    Friend Sub SaveChanges(ByVal colCategories As Categories)
        Dim o As OutlookItem
        For i As Integer = 1 To Me.Count
            o = Me._List(i)
            ' Only items flagged Changed are saved; the collection flag is cleared afterwards
            ' whether or not each save found its Outlook item.
            If o.Changed Then o.Save(colCategories)
        Next
        Me._Changed = False
    End Sub
    Friend Sub Clear()
        If Me._List.Count > 0 Then Me._List.Clear()
        Me._Changed = False
    End Sub
#End Region

#Region " Properties "
    Friend ReadOnly Property Count() As Integer
        Get
            Return Me._List.Count
        End Get
    End Property
    Default Friend ReadOnly Property Item(ByVal key As String) As OutlookItem
        Get
            ' An unknown key returns Nothing instead of raising the Collection's error.
            If Me._List.Contains(key) Then
                Return Me._List.Item(key)
            End If
            Return Nothing
        End Get
    End Property
    Friend Property IsStart() As Boolean
        Get
            Return Me._IsStart
        End Get
        Set(ByVal value As Boolean)
            Me._IsStart = value
        End Set
    End Property
    Friend Property Changed() As Boolean
        Get
            Return Me._Changed
        End Get
        Set(ByVal value As Boolean)
            Me._Changed = value
        End Set
    End Property
    Private _IsStart As Boolean = False
    Private _Changed As Boolean = False
    Private _List As New Collection
    Private _FolderList As Collection = Nothing
#End Region

End Class
