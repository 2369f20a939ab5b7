' Stand-in for the Redemption library, working on the Outlook stand-in's in-memory mailbox.
' Folders of the mailbox: their items, hidden (associated) items, subfolders and properties.

Imports Microsoft.Office.Interop.Outlook

Namespace Redemption

    Public Class RDOFolder

        Private ReadOnly _Session As RDOSession
        Private ReadOnly _Folder As Folder

        Friend Sub New(ByVal Session As RDOSession, ByVal Folder As Folder)
            _Session = Session
            _Folder = Folder
        End Sub

        Friend ReadOnly Property MailboxFolder As Folder
            Get
                Return _Folder
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return _Folder.Name
            End Get
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return _Folder.EntryID
            End Get
        End Property

        Public ReadOnly Property StoreID As String
            Get
                Return _Folder.StoreID
            End Get
        End Property

        Public ReadOnly Property Store As RDOStore
            Get
                Return New RDOStore(_Session, _Folder.Store)
            End Get
        End Property

        ''' <summary>The parent folder, Nothing for the top of a store.</summary>
        Public ReadOnly Property Parent As RDOFolder
            Get
                If _Folder.ParentFolder Is Nothing Then Return Nothing
                Return New RDOFolder2(_Session, _Folder.ParentFolder)
            End Get
        End Property

        Public ReadOnly Property Session As RDOSession
            Get
                Return _Session
            End Get
        End Property

        ''' <summary>The OlItemType number of the items the folder holds.</summary>
        Public ReadOnly Property DefaultItemType As Integer
            Get
                Return CInt(_Folder.DefaultItemType)
            End Get
        End Property

        Public ReadOnly Property UnReadItemCount As Integer
            Get
                Return _Folder.UnReadItemCount
            End Get
        End Property

        Public ReadOnly Property Items As RDOItems
            Get
                Return New RDOItems(_Session, _Folder, False)
            End Get
        End Property

        Public ReadOnly Property HiddenItems As RDOItems
            Get
                Return New RDOItems(_Session, _Folder, True)
            End Get
        End Property

        Public ReadOnly Property Folders As RDOFolders
            Get
                Return New RDOFolders(_Session, _Folder)
            End Get
        End Property

        ''' <summary>A folder property by tag (PR_ACCESS, PR_ATTR_HIDDEN, … or Props), Nothing when not set.</summary>
        Default Public ReadOnly Property Fields(ByVal PropTag As Object) As Object
            Get
                Return PropertyMap.GetFolderProp(_Folder, PropertyMap.ParseTag(PropTag))
            End Get
        End Property

    End Class

    ''' <summary>Every folder the session hands out is of this type.</summary>
    Public Class RDOFolder2
        Inherits RDOFolder

        Friend Sub New(ByVal Session As RDOSession, ByVal Folder As Folder)
            MyBase.New(Session, Folder)
        End Sub
    End Class

    ''' <summary>Subfolders of a folder (1-based).</summary>
    Public Class RDOFolders
        Private ReadOnly _Session As RDOSession
        Private ReadOnly _Parent As Folder

        Friend Sub New(ByVal Session As RDOSession, ByVal Parent As Folder)
            _Session = Session
            _Parent = Parent
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _Parent.Folders.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As RDOFolder
            Get
                Return New RDOFolder2(_Session, CType(_Parent.Folders.Item(Index), Folder))
            End Get
        End Property
    End Class

End Namespace
