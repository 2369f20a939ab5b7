' Part of the Outlook stand-in (host program) for running the add-in without Outlook.
' Outlook's collections: Items, Folders, Stores, Selection. Indexes are 1-based as in Outlook.

Namespace Microsoft.Office.Interop.Outlook

#Region "Items"

    ''' <summary>
    ''' The items of one folder, with the events ItemAdd, ItemChange and ItemRemove.
    ''' </summary>
    Public Class Items
        Implements IEnumerable

        Public Event ItemAdd(ByVal Item As Object)
        Public Event ItemChange(ByVal Item As Object)
        Public Event ItemRemove()

        Private ReadOnly _Folder As Folder
        Private _FindFilter As ItemFilter
        Private _FindPos As Integer

        Friend Sub New(folder As Folder)
            _Folder = folder
        End Sub

        Public ReadOnly Property Parent As Object
            Get
                Return _Folder
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _Folder.ItemList.Count
            End Get
        End Property

        ''' <summary>
        ''' By 1-based position or by subject.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then
                    For Each it As OutlookItemBase In _Folder.ItemList.ToArray()
                        If String.Equals(it.Subject, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return it
                    Next
                    Return Nothing
                End If
                Return _Folder.ItemList(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>
        ''' First item matching a filter ("[Email1Address]='a@b.c'" or "@SQL=..."), Nothing if none.
        ''' </summary>
        Public Function Find(Filter As String) As Object
            _FindFilter = ItemFilter.Parse(Filter)
            _FindPos = 0
            Return FindNext()
        End Function

        Public Function FindNext() As Object
            If _FindFilter Is Nothing Then Return Nothing
            Dim list As OutlookItemBase() = _Folder.ItemList.ToArray()
            Do While _FindPos < list.Length
                Dim it As OutlookItemBase = list(_FindPos)
                _FindPos += 1
                If _FindFilter.Matches(it) Then Return it
            Loop
            Return Nothing
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _Folder.ItemList.ToArray().GetEnumerator()
        End Function

        Friend Sub RaiseItemAdd(item As OutlookItemBase)
            RaiseEvent ItemAdd(item)
        End Sub

        Friend Sub RaiseItemChange(item As OutlookItemBase)
            RaiseEvent ItemChange(item)
        End Sub

        Friend Sub RaiseItemRemove()
            RaiseEvent ItemRemove()
        End Sub

    End Class

#End Region

#Region "Folders"

    ''' <summary>
    ''' Subfolders of a folder, or the root folders of all stores (NameSpace.Folders).
    ''' </summary>
    Public Class Folders
        Implements IEnumerable

        Private ReadOnly _Owner As Folder
        Private ReadOnly _Session As [NameSpace]

        Friend Sub New(owner As Folder)
            _Owner = owner
        End Sub

        Friend Sub New(session As [NameSpace])
            _Session = session
        End Sub

        Private Function List() As List(Of Folder)
            If _Owner IsNot Nothing Then Return _Owner.FolderList
            Return _Session.Mailbox.Stores.Select(Function(s) s.GetRootFolder()).ToList()
        End Function

        Public ReadOnly Property Parent As Object
            Get
                If _Owner IsNot Nothing Then Return _Owner
                Return _Session
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return List().Count
            End Get
        End Property

        ''' <summary>
        ''' By 1-based position or by name; Nothing when no folder has that name.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Object) As Folder
            Get
                Dim l As List(Of Folder) = List()
                If TypeOf Index Is String Then
                    For Each f As Folder In l.ToArray()
                        If String.Equals(f.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return f
                    Next
                    Return Nothing
                End If
                Return l(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>
        ''' Creates a subfolder; its item type is given by an OlDefaultFolders value as in Outlook,
        ''' otherwise taken from the parent.
        ''' </summary>
        Public Function Add(Name As String, Optional Type As Object = Nothing) As Folder
            If _Owner Is Nothing Then Throw New InvalidOperationException("A store root cannot be added here.")
            If Item(Name) IsNot Nothing Then Throw New System.Runtime.InteropServices.COMException("Cannot create the folder.")
            Dim f As New Folder(_Owner.Store, _Owner)
            f.Name = Name
            f.EntryID = _Owner.Store.Mailbox.NewEntryID()
            f.DefaultItemType = _Owner.DefaultItemType
            If Type IsNot Nothing AndAlso Not TypeOf Type Is System.Reflection.Missing Then
                Select Case CType(CInt(Type), OlDefaultFolders)
                    Case OlDefaultFolders.olFolderCalendar : f.DefaultItemType = OlItemType.olAppointmentItem
                    Case OlDefaultFolders.olFolderContacts : f.DefaultItemType = OlItemType.olContactItem
                    Case OlDefaultFolders.olFolderTasks : f.DefaultItemType = OlItemType.olTaskItem
                    Case OlDefaultFolders.olFolderJournal : f.DefaultItemType = OlItemType.olJournalItem
                    Case OlDefaultFolders.olFolderNotes : f.DefaultItemType = OlItemType.olNoteItem
                    Case Else : f.DefaultItemType = OlItemType.olMailItem
                End Select
            End If
            _Owner.FolderList.Add(f)
            View.CopySharedViews(f)
            f.Views.EnsureDefault()
            Return f
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List().ToArray().GetEnumerator()
        End Function

    End Class

#End Region

#Region "Stores"

    Public Class Stores
        Implements IEnumerable

        Private ReadOnly _Mailbox As Mailbox

        Friend Sub New(mailbox As Mailbox)
            _Mailbox = mailbox
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _Mailbox.Stores.Count
            End Get
        End Property

        ''' <summary>
        ''' By 1-based position or by display name.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Object) As Store
            Get
                If TypeOf Index Is String Then
                    For Each s As Store In _Mailbox.Stores
                        If String.Equals(s.DisplayName, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return s
                    Next
                    Return Nothing
                End If
                Return _Mailbox.Stores(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _Mailbox.Stores.ToArray().GetEnumerator()
        End Function

    End Class

#End Region

#Region "Selection"

    ''' <summary>
    ''' The items selected in an explorer (a snapshot).
    ''' </summary>
    Public Class Selection
        Implements IEnumerable

        Private ReadOnly _List As List(Of Object)

        Friend Sub New(items As IEnumerable(Of Object))
            _List = New List(Of Object)(items)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Return _List(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _List.GetEnumerator()
        End Function

    End Class

#End Region

End Namespace
