Imports System.Runtime.InteropServices
Imports C1.Win.C1FlexGrid

''' <summary>
''' Outlook's task pane factory (ICTPFactory.CreateCTP, called by QcGlobal.GetNewTaskPane) creates
''' the pane's content control by this ProgId.
''' </summary>
<ComVisible(True), ProgId("CategoryManager.QCCtrl")> _
Partial Public Class QCCtrl

#Region " Interner Klassen "

    ''' <summary>
    ''' Flags of the selected categories: private, public or both (Mixed). The values are those of
    ''' MasterlistPermissions.CategoryType, into which they are cast.
    ''' </summary>
    <Flags()> _
    Friend Enum CategoryTypes
        PrivateOnly = 1
        PublicOnly = 2
        Mixed = PrivateOnly Or PublicOnly
    End Enum

    ''' <summary>
    ''' An entry of the group box. The box shows ToString, so its Text is the group name, which is
    ''' stored as the last selected group.
    ''' </summary>
    Friend Class GroupItem
        Private _Name As String = ""
        Private _IsPrivate As Boolean = False

        Friend Sub New(ByVal Name As String, ByVal IsPrivate As Boolean)
            _Name = Name
            _IsPrivate = IsPrivate
        End Sub

        Friend ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property

        Friend ReadOnly Property DisplayName() As String
            Get
                Return _Name
            End Get
        End Property

        ''' <summary>
        ''' True for a group of the private groups, False for a public group.
        ''' </summary>
        Friend ReadOnly Property IsPrivate() As Boolean
            Get
                Return _IsPrivate
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return _Name
        End Function
    End Class

    ''' <summary>
    ''' One category change for the DataWriter: Checked adds the name to the items, Unchecked
    ''' removes it.
    ''' </summary>
    Friend Class GridItem
        Private _Name As String = ""
        Private _State As CheckEnum
        Private _IsPrivate As Boolean = False

        Friend Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        Friend Property State() As CheckEnum
            Get
                Return _State
            End Get
            Set(ByVal value As CheckEnum)
                _State = value
            End Set
        End Property

        Friend Property IsPrivate() As Boolean
            Get
                Return _IsPrivate
            End Get
            Set(ByVal value As Boolean)
                _IsPrivate = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Selected grid rows, kept by category name, and the first visible row (TopRow -1: none).
    ''' </summary>
    Friend Class Selection
        Private _TopRow As Integer = -1
        Private _List As New NameList

        Friend Property TopRow() As Integer
            Get
                Return _TopRow
            End Get
            Set(ByVal value As Integer)
                _TopRow = value
            End Set
        End Property

        Friend ReadOnly Property List() As NameList
            Get
                Return _List
            End Get
        End Property

        Friend Sub Clear()
            _TopRow = -1
            _List.Clear()
        End Sub

        ''' <summary>
        ''' A separate copy, so clearing this selection leaves the copy as it was.
        ''' </summary>
        Friend Function Copy() As Selection
            Dim Result As New Selection
            Result.TopRow = _TopRow
            For i As Integer = 1 To _List.Count
                Result.List.Add(_List(i))
            Next
            Return Result
        End Function
    End Class

    ''' <summary>
    ''' Names in the order added; the index is 1-based.
    ''' </summary>
    Friend Class NameList
        Private _Names As New List(Of String)

        Friend Sub Add(ByVal Name As String)
            _Names.Add(Name)
        End Sub

        Friend Sub Clear()
            _Names.Clear()
        End Sub

        Friend ReadOnly Property Count() As Integer
            Get
                Return _Names.Count
            End Get
        End Property

        Default Friend ReadOnly Property Item(ByVal Index As Integer) As String
            Get
                Return _Names(Index - 1)
            End Get
        End Property
    End Class

    Partial Private Class DataWriter
        ''' <summary>
        ''' The change a GridItem's State stands for.
        ''' </summary>
        Friend Enum ItemState
            Added = CInt(CheckEnum.Checked)
            Removed = CInt(CheckEnum.Unchecked)
        End Enum

        Private Sub SetSubjectForImap(ByVal Item As Object)
            QcGlobal.SetSubjectForImap(Item)
        End Sub

        ''' <summary>
        ''' Joins the names of a Collection of GridItems with ";", e.g. "A;B". An empty Collection
        ''' gives "".
        ''' </summary>
        Private Function NamesToString(ByVal Items As Collection) As String
            Dim Names As New List(Of String)
            For i As Integer = 1 To Items.Count
                Names.Add(DirectCast(Items.Item(i), QCCtrl.GridItem).Name)
            Next
            Return String.Join(";", Names)
        End Function
    End Class

#End Region

End Class
