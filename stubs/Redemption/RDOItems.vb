' Stand-in for the Redemption library, working on the Outlook stand-in's in-memory mailbox.
' Items or hidden items of a folder: index, subject lookup, Add, Find/FindNext and the raw table.

Imports Microsoft.Office.Interop.Outlook

Namespace Redemption

    Public Interface IRDOItems
        Function Add(Optional ByVal Type As Object = Nothing) As RDOMail
    End Interface

    Public Class RDOItems
        Implements IRDOItems

        Private ReadOnly _Session As RDOSession
        Private ReadOnly _Folder As Folder
        Private ReadOnly _Hidden As Boolean
        Private _Find As ItemRestriction
        Private _FindPosition As Integer

        Friend Sub New(ByVal Session As RDOSession, ByVal Folder As Folder, ByVal Hidden As Boolean)
            _Session = Session
            _Folder = Folder
            _Hidden = Hidden
        End Sub

        ''' <summary>The folder's list these items are: ItemList or HiddenItems.</summary>
        Friend Function GetList() As List(Of OutlookItemBase)
            If _Hidden Then Return _Folder.HiddenItems
            Return _Folder.ItemList
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return GetList().Count
            End Get
        End Property

        ''' <summary>By 1-based index, or by subject (for hidden items also by message class); Nothing when no item has it.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As RDOMail
            Get
                Dim list As List(Of OutlookItemBase) = GetList()
                If TypeOf Index Is String Then
                    Dim key As String = CStr(Index)
                    Dim found As OutlookItemBase = list.FirstOrDefault(Function(i) String.Equals(i.Subject, key, StringComparison.OrdinalIgnoreCase))
                    If found Is Nothing AndAlso _Hidden Then
                        found = list.FirstOrDefault(Function(i) String.Equals(i.MessageClass, key, StringComparison.OrdinalIgnoreCase))
                    End If
                    If found Is Nothing Then Return Nothing
                    Return New RDOMail(_Session, found)
                End If
                Return New RDOMail(_Session, list(CInt(Index) - 1))
            End Get
        End Property

        Public Function GetFirst() As RDOMail
            Dim list As List(Of OutlookItemBase) = GetList()
            If list.Count = 0 Then Return Nothing
            Return New RDOMail(_Session, list(0))
        End Function

        ''' <summary>
        ''' A new message of the given message class (or OlItemType number) in this folder; it is
        ''' stored in the folder when it is saved first.
        ''' </summary>
        Public Function Add(Optional ByVal Type As Object = Nothing) As RDOMail Implements IRDOItems.Add
            Dim messageClass As String
            If Type Is Nothing OrElse TypeOf Type Is System.Reflection.Missing Then
                messageClass = OutlookItemBase.MessageClassOf(_Folder.DefaultItemType)
            ElseIf TypeOf Type Is String Then
                messageClass = CStr(Type)
            Else
                messageClass = OutlookItemBase.MessageClassOf(CType(CInt(Type), OlItemType))
            End If
            Dim item As OutlookItemBase = OutlookItemBase.CreateForMessageClass(messageClass)
            item.Hidden = _Hidden
            Return New RDOMail(_Session, item, _Folder)
        End Function

        ''' <summary>The contents table of these items, for a MAPITable ("dimdo.sfTable").</summary>
        Public ReadOnly Property RawTable As Object
            Get
                Return New RawTable(Me)
            End Get
        End Property

        ''' <summary>First item matching an Outlook filter such as "[ReceivedTime] >= '2024-01-31 12:00:00 AM'"; Nothing when none does.</summary>
        Public Function Find(ByVal Filter As String) As RDOMail
            _Find = New ItemRestriction(Filter)
            _FindPosition = 0
            Return FindNext()
        End Function

        ''' <summary>The next item matching the filter of the last Find; Nothing when there is no more.</summary>
        Public Function FindNext() As RDOMail
            If _Find Is Nothing Then Return Nothing
            Dim list As List(Of OutlookItemBase) = GetList()
            Do While _FindPosition < list.Count
                Dim i As OutlookItemBase = list(_FindPosition)
                _FindPosition += 1
                If _Find.Matches(i) Then Return New RDOMail(_Session, i)
            Loop
            Return Nothing
        End Function

    End Class

End Namespace
