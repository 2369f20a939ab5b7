' Nested helper types for frmMain that carry grid positions, item data, filter settings, selection
' summaries and drag-and-drop payloads between the form's handlers. FilterSettings is the main
' stateful piece: it keeps eight item-type flags plus category-count, member and masterlist
' filters, and the form reads and writes them through its default indexer, the radio-button
' setters and SetCategoryCount. SelectedCategories and SelCatStatistic read the grid's current
' selection once, in their constructors, and expose the result as read-only fields, so a new
' instance is needed after the selection changes. DragDropData wraps dragged Outlook items in an
' IDataObject that answers every format request with itself.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.IO
Imports Microsoft.Office.Interop
Imports VB = Microsoft.VisualBasic
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports CategoryManager.frmMain
Imports System.Collections.ObjectModel

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form
    Implements PrideTor.IControlResource
    Implements PrideTor.IFormSize

    ''' <summary>
    ''' Immutable pair of category key and item id. A Nothing argument leaves the empty-string
    ''' default in place, so neither property ever returns Nothing.
    ''' </summary>
    Private Class GridPosition
        Private _CategoryKey As String = ""
        Private _ItemID As String = ""
        Friend ReadOnly Property CategoryKey() As String
            Get
                Return _CategoryKey
            End Get
        End Property
        Friend ReadOnly Property ItemID() As String
            Get
                Return _ItemID
            End Get
        End Property
        ''' <summary>
        ''' Exceptions are only logged, so construction always yields an instance, with empty
        ''' strings for any field that was not set.
        ''' </summary>
        Friend Sub New(ByVal CatKey As String, ByVal ItemKey As String)
            Try
                If Not CatKey Is Nothing Then _CategoryKey = CatKey
                If Not ItemKey Is Nothing Then _ItemID = ItemKey
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
    End Class
    ''' <summary>
    ''' Each string setter ignores Nothing, so a property keeps its previous value, starting from
    ''' "", and a caller cannot clear it by assigning Nothing.
    ''' </summary>
    Private Class ItemData
        Private _EntryId As String = ""
        Private _Subject As String = ""
        Private _MsgClass As String = ""

        Friend Property EntryId() As String
            Get
                Return _EntryId
            End Get
            Set(ByVal Value As String)
                If Not Value Is Nothing Then _EntryId = Value
            End Set
        End Property
        Friend Property Subject() As String
            Get
                Return _Subject
            End Get
            Set(ByVal Value As String)
                If Not Value Is Nothing Then _Subject = Value
            End Set
        End Property
        Friend Property MsgClass() As String
            Get
                Return _MsgClass
            End Get
            Set(ByVal Value As String)
                If Not Value Is Nothing Then _MsgClass = Value
            End Set
        End Property

        ''' <summary>
        ''' Nullable so that an item without a known date can be told apart from any real date. It
        ''' stays Nothing until assigned.
        ''' </summary>
        Friend ItemDate As Nullable(Of Date) = Nothing
    End Class
    ''' <summary>
    ''' Fixed column positions 0 to 7, declared as Shared ReadOnly fields rather than constants, so
    ''' they are read at run time and cannot appear in constant expressions.
    ''' </summary>
    Private Class TableCol
        Friend Shared ReadOnly EntryID As Integer = 0
        Friend Shared ReadOnly EntryIDLong As Integer = 1
        Friend Shared ReadOnly Subject As Integer = 2
        Friend Shared ReadOnly Lastmodify As Integer = 3
        Friend Shared ReadOnly MsgClass As Integer = 4
        Friend Shared ReadOnly MsgDelivery As Integer = 5
        Friend Shared ReadOnly Creation As Integer = 6
        Friend Shared ReadOnly Cats As Integer = 7
    End Class
    ''' <summary>
    ''' Pairs a display caption with an Outlook item type. ToString returns the caption, so a list
    ''' control holding these objects shows the caption text.
    ''' </summary>
    Private Class FilterItem   'Item types
        Private _Caption As String
        Private _ItemType As Outlook.OlItemType

        Friend ReadOnly Property Caption() As String
            Get
                Return _Caption
            End Get
        End Property
        Friend ReadOnly Property ItemType() As Outlook.OlItemType
            Get
                Return _ItemType
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return _Caption
        End Function
        Friend Sub New(ByVal Caption As String, ByVal ItemType As Outlook.OlItemType)
            Try
                _Caption = Caption
                _ItemType = ItemType
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
    End Class
    ''' <summary>
    ''' A new instance passes everything: all eight type flags are True, and category index 0 turns
    ''' the count test off. Reset sets the count to 0 while a new instance starts at 1. MatchCount
    ''' ignores the count while the index is 0, so this has no effect until an index is set.
    ''' </summary>
    Friend Class FilterSettings
        Private _Task As Boolean = True
        Private _Mail As Boolean = True
        Private _Journal As Boolean = True
        Private _Contact As Boolean = True
        Private _Note As Boolean = True
        Private _Post As Boolean = True
        Private _Appointment As Boolean = True
        Private _DistList As Boolean = True
        Private _AssignedCatIndex As Integer = 0
        Private _AssignedCatCount As Integer = 1
        Private _Member As Categories.FilterMemberEnum = Categories.FilterMemberEnum.All
        Private _Masterlist As Categories.FilterMasterlistEnum = Categories.FilterMasterlistEnum.All

        ''' <summary>
        ''' Starts from a default instance, where every type is allowed, and removes only the types
        ''' switched off here. The count values go back through SetCategoryCount, where they are
        ''' clamped again. The values stored here are already in range, so they come through
        ''' unchanged. The enum-typed private overloads are chosen for the member and masterlist
        ''' values.
        ''' </summary>
        Friend Function Copy() As FilterSettings
            Dim ret As New FilterSettings
            If _Task = False Then ret.RemoveType(Outlook.OlItemType.olTaskItem)
            If _Mail = False Then ret.RemoveType(Outlook.OlItemType.olMailItem)
            If _Journal = False Then ret.RemoveType(Outlook.OlItemType.olJournalItem)
            If _Contact = False Then ret.RemoveType(Outlook.OlItemType.olContactItem)
            If _Note = False Then ret.RemoveType(Outlook.OlItemType.olNoteItem)
            If _Post = False Then ret.RemoveType(Outlook.OlItemType.olPostItem)
            If _Appointment = False Then ret.RemoveType(Outlook.OlItemType.olAppointmentItem)
            If _DistList = False Then ret.RemoveType(Outlook.OlItemType.olDistributionListItem)
            ret.SetCategoryCount(_AssignedCatIndex, _AssignedCatCount)
            ret.SetFilterMasterlist(_Masterlist)
            ret.SetFilterMember(_Member)
            Return ret
        End Function

        Friend Sub Reset()
            _Task = True
            _Mail = True
            _Journal = True
            _Contact = True
            _Note = True
            _Post = True
            _Appointment = True
            _DistList = True
            _AssignedCatIndex = 0
            _AssignedCatCount = 0
            _Member = Categories.FilterMemberEnum.All
            _Masterlist = Categories.FilterMasterlistEnum.All
        End Sub

        ''' <summary>
        ''' Checks whether any of the four filter dimensions narrows the result. The stored count is
        ''' not checked on its own, because it has no effect while AssignedCatIndex is 0.
        ''' </summary>
        Friend ReadOnly Property FilterIsSet() As Boolean
            Get
                Return (AssignedCatIndex <> 0 _
                        OrElse Not AllItemTypes _
                        OrElse _Member <> Categories.FilterMemberEnum.All _
                        OrElse _Masterlist <> Categories.FilterMasterlistEnum.All)
            End Get
        End Property

        ''' <summary>
        ''' Types without their own flag fall to Case Else and always match, so only the eight
        ''' listed types can ever be filtered out.
        ''' </summary>
        Friend Function MatchType(ByVal value As Outlook.OlItemType) As Boolean
            Select Case value
                Case Outlook.OlItemType.olTaskItem : Return _Task
                Case Outlook.OlItemType.olMailItem : Return _Mail
                Case Outlook.OlItemType.olJournalItem : Return _Journal
                Case Outlook.OlItemType.olContactItem : Return _Contact
                Case Outlook.OlItemType.olNoteItem : Return _Note
                Case Outlook.OlItemType.olPostItem : Return _Post
                Case Outlook.OlItemType.olAppointmentItem : Return _Appointment
                Case Outlook.OlItemType.olDistributionListItem : Return _DistList
                Case Else : Return True
            End Select
        End Function

        ''' <summary>
        ''' Indexes 1 to 8 map to the eight type flags, and any other index, including 0, reads
        ''' AllItemTypes. Both language branches map each index to the same flag and differ only in
        ''' the order of their cases, so the value returned does not depend on LangId.
        ''' </summary>
        Default Friend Property SelectedIndex(ByVal index As Integer) As Boolean
            Get
                If PrideTor.Language.LangId = 1031 Then
                    Select Case index
                        Case 1 : Return _Task
                        Case 2 : Return _Mail
                        Case 3 : Return _Journal
                        Case 4 : Return _Contact
                        Case 5 : Return _Note
                        Case 6 : Return _Post
                        Case 7 : Return _Appointment
                        Case 8 : Return _DistList
                        Case Else : Return AllItemTypes
                    End Select
                Else
                    Select Case index
                        Case 7 : Return _Appointment
                        Case 4 : Return _Contact
                        Case 8 : Return _DistList
                        Case 3 : Return _Journal
                        Case 2 : Return _Mail
                        Case 5 : Return _Note
                        Case 6 : Return _Post
                        Case 1 : Return _Task
                        Case Else : Return AllItemTypes
                    End Select
                End If
            End Get
            Set(ByVal value As Boolean)
                ' Index 0 sets all eight flags at once. Example: setting index 0 to False and then
                ' index 2 to True leaves only Mail allowed, so reading index 0 returns False.
                ' Indexes outside 0 to 8 change nothing.
                If index = 0 Then
                    _Task = value
                    _Mail = value
                    _Journal = value
                    _Contact = value
                    _Note = value
                    _Post = value
                    _Appointment = value
                    _DistList = value
                Else
                    If PrideTor.Language.LangId = 1031 Then
                        Select Case index
                            Case 1 : _Task = value
                            Case 2 : _Mail = value
                            Case 3 : _Journal = value
                            Case 4 : _Contact = value
                            Case 5 : _Note = value
                            Case 6 : _Post = value
                            Case 7 : _Appointment = value
                            Case 8 : _DistList = value
                        End Select
                    Else
                        Select Case index
                            Case 7 : _Appointment = value
                            Case 4 : _Contact = value
                            Case 8 : _DistList = value
                            Case 3 : _Journal = value
                            Case 2 : _Mail = value
                            Case 5 : _Note = value
                            Case 6 : _Post = value
                            Case 1 : _Task = value
                        End Select
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' True only when all eight flags are set. Clearing any one of them makes FilterIsSet
        ''' report an active filter.
        ''' </summary>
        Friend ReadOnly Property AllItemTypes() As Boolean
            Get
                Return (_Task _
                        And _Mail _
                        And _Journal _
                        And _Contact _
                        And _Note _
                        And _Post _
                        And _Appointment _
                        And _DistList)
            End Get
        End Property

        Friend ReadOnly Property Task() As Boolean
            Get
                Return _Task
            End Get
        End Property
        Friend ReadOnly Property Mail() As Boolean
            Get
                Return _Mail
            End Get
        End Property
        Friend ReadOnly Property Journal() As Boolean
            Get
                Return _Journal
            End Get
        End Property
        Friend ReadOnly Property Contact() As Boolean
            Get
                Return _Contact
            End Get
        End Property
        Friend ReadOnly Property Note() As Boolean
            Get
                Return _Note
            End Get
        End Property
        Friend ReadOnly Property Post() As Boolean
            Get
                Return _Post
            End Get
        End Property
        Friend ReadOnly Property Appointment() As Boolean
            Get
                Return _Appointment
            End Get
        End Property
        Friend ReadOnly Property DistList() As Boolean
            Get
                Return _DistList
            End Get
        End Property

        ''' <summary>
        ''' AddType and RemoveType touch only the eight listed types. Any other OlItemType value
        ''' leaves every flag unchanged.
        ''' </summary>
        Friend Sub AddType(ByVal ItemType As Outlook.OlItemType)
            Select Case ItemType
                Case Outlook.OlItemType.olTaskItem : _Task = True
                Case Outlook.OlItemType.olMailItem : _Mail = True
                Case Outlook.OlItemType.olJournalItem : _Journal = True
                Case Outlook.OlItemType.olContactItem : _Contact = True
                Case Outlook.OlItemType.olNoteItem : _Note = True
                Case Outlook.OlItemType.olPostItem : _Post = True
                Case Outlook.OlItemType.olAppointmentItem : _Appointment = True
                Case Outlook.OlItemType.olDistributionListItem : _DistList = True
            End Select
        End Sub
        Friend Sub RemoveType(ByVal ItemType As Outlook.OlItemType)
            Select Case ItemType
                Case Outlook.OlItemType.olTaskItem : _Task = False
                Case Outlook.OlItemType.olMailItem : _Mail = False
                Case Outlook.OlItemType.olJournalItem : _Journal = False
                Case Outlook.OlItemType.olContactItem : _Contact = False
                Case Outlook.OlItemType.olNoteItem : _Note = False
                Case Outlook.OlItemType.olPostItem : _Post = False
                Case Outlook.OlItemType.olAppointmentItem : _Appointment = False
                Case Outlook.OlItemType.olDistributionListItem : _DistList = False
            End Select
        End Sub

        ''' <summary>
        ''' AssignedCatIndex selects the comparison: 1 is equal, 2 not equal, 3 at least, 4 at most,
        ''' 5 less than and 6 greater than AssignedCatCount. Example: with index 3 and count 2, a
        ''' value of 3 matches and a value of 1 does not. Index 0 accepts every value.
        ''' </summary>
        Friend Function MatchCount(ByVal value As Integer) As Boolean
            Select Case _AssignedCatIndex
                Case 1 : Return (value = _AssignedCatCount)
                Case 2 : Return (value <> _AssignedCatCount)
                Case 3 : Return (value >= _AssignedCatCount)
                Case 4 : Return (value <= _AssignedCatCount)
                Case 5 : Return (value < _AssignedCatCount)
                Case 6 : Return (value > _AssignedCatCount)
                Case Else : Return True
            End Select
        End Function
        Friend ReadOnly Property AssignedCatIndex() As Integer
            Get
                Return _AssignedCatIndex
            End Get
        End Property
        Friend ReadOnly Property AssignedCatCount() As Integer
            Get
                Return _AssignedCatCount
            End Get
        End Property
        ''' <summary>
        ''' Clamps the count to 0..99 and forces an index outside 0..6 to 0. Example: (9, 150)
        ''' stores index 0 and count 99, so the count is kept but the filter is off.
        ''' </summary>
        Friend Sub SetCategoryCount(ByVal AssignedCatIndex As Integer, ByVal Count As Integer)
            If Count < 0 Then
                Count = 0
            ElseIf Count > 99 Then
                Count = 99
            End If
            _AssignedCatCount = Count
            If AssignedCatIndex < 0 _
            OrElse AssignedCatIndex > 6 Then
                AssignedCatIndex = 0
            End If
            _AssignedCatIndex = AssignedCatIndex
        End Sub

        ''' <summary>
        ''' Reads the form's radio buttons in priority order: All wins, then InUse, and if neither
        ''' is checked the filter becomes NoMember.
        ''' </summary>
        Friend Sub SetFilterMember(ByVal f As frmMain)
            If f.optInUseAll.Checked Then
                _Member = Categories.FilterMemberEnum.All
            ElseIf f.optInUse.Checked Then
                _Member = Categories.FilterMemberEnum.MemberOnly
            Else
                _Member = Categories.FilterMemberEnum.NoMember
            End If
        End Sub
        ''' <summary>
        ''' Private enum overload used by Copy to move a stored value across without a form
        ''' instance.
        ''' </summary>
        Private Sub SetFilterMember(ByVal FilterMember As Categories.FilterMemberEnum)
            _Member = FilterMember
        End Sub
        Friend ReadOnly Property Member() As Categories.FilterMemberEnum
            Get
                Return _Member
            End Get
        End Property

        ''' <summary>
        ''' Same priority logic as SetFilterMember: InListAll, then InList, and otherwise
        ''' NoMasterlist.
        ''' </summary>
        Friend Sub SetFilterMasterlist(ByVal f As frmMain)
            If f.optInListAll.Checked Then
                _Masterlist = Categories.FilterMasterlistEnum.All
            ElseIf f.optInList.Checked Then
                _Masterlist = Categories.FilterMasterlistEnum.MasterlistOnly
            Else
                _Masterlist = Categories.FilterMasterlistEnum.NoMasterlist
            End If
        End Sub
        ''' <summary>
        ''' Private enum overload used by Copy.
        ''' </summary>
        Private Sub SetFilterMasterlist(ByVal FilterMasterlist As Categories.FilterMasterlistEnum)
            _Masterlist = FilterMasterlist
        End Sub
        Friend ReadOnly Property Masterlist() As Categories.FilterMasterlistEnum
            Get
                Return _Masterlist
            End Get
        End Property

    End Class

    ''' <summary>
    ''' No explicit values are given, so the members number 0 to 5 in declaration order. Reordering
    ''' them changes any stored or compared integer values.
    ''' </summary>
    Friend Enum DisplayAction
        ML
        Filter
        Refresh
        CloseFolder
        SelectFolder
        EditFolder
    End Enum

#Region "Class SelectedCategories, SelCatStatistic"
    ''' <summary>
    ''' Snapshot of the categories behind the grid's selected rows, taken once in the constructor.
    ''' </summary>
    Private Class SelectedCategories
        Private _List As New Collection
        Friend ReadOnly HasMember As Boolean
        Friend ReadOnly Property Count() As Integer
            Get
                Return _List.Count
            End Get
        End Property
        ''' <summary>
        ''' Index is 1-based, as with the VB Collection underneath. An index greater than Count
        ''' returns Nothing instead of throwing.
        ''' </summary>
        Default Friend ReadOnly Property Item(ByVal index As Integer) As Category
            Get
                If _List.Count >= index Then Return DirectCast(_List.Item(index), Category)
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' For each selected row, the row's RowData is used as the category key. Rows with no key
        ''' are skipped. HasMember becomes True as soon as any selected category reports a member
        ''' count above zero. If an exception occurs it is logged, and the categories added before
        ''' it remain in the list.
        ''' </summary>
        Friend Sub New(ByVal fg As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic)
            Try
                Dim CatKey As String = ""
                Dim app As Application = ThisApp.Application
                Dim cats As Categories = app.Categories
                Dim cat As Category = Nothing
                ' SelectedRows gives the number of selected rows, and SelectedRow(i) turns the
                ' i-th selection into a grid row index.
                For i As Integer = 0 To fg.SelectedRows - 1
                    CatKey = CStr(fg.RowData(fg.SelectedRow(i)))
                    If Not CatKey Is Nothing AndAlso CatKey.Length > 0 Then
                        cat = cats.Item(CatKey, True) 'Get the category
                        _List.Add(cat)
                        If cat.MemberCount(True) > 0 Then HasMember = True
                    End If
                Next
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
    End Class
    ''' <summary>
    ''' Summarises the current selection for later enable/disable decisions. With no selected rows,
    ''' every flag stays False and selectedTypes stays None.
    ''' </summary>
    Private Class SelCatStatistic
        Friend ReadOnly selectedTypes As MasterlistPermissions.CategoryType = MasterlistPermissions.CategoryType.None
        Friend ReadOnly isNoCatSelected As Boolean
        Friend ReadOnly isMLSelected As Boolean
        Friend ReadOnly isOnlyMLSelected As Boolean
        Friend ReadOnly isNoMLSelected As Boolean
        Friend ReadOnly isOnlyNoMLSelected As Boolean
        Friend Sub New(ByVal fg As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic)
            Dim selectedML As Integer
            Dim selectedNoML As Integer

            Dim rowCount As Integer = fg.SelectedRows
            If rowCount > 0 Then
                Dim app As Application = ThisApp.Application
                Dim cats As Categories = app.Categories
                ' If the default category's row is selected, selectedTypes is fixed at DefaultType
                ' and isNoCatSelected is set. The loop below then adds no public or private flags.
                Dim cat As Category = cats.DefaultCategory(True)
                Dim index As Integer = fg.FindRow(cat.Key)
                If fg.IsSelected(index) Then
                    selectedTypes = MasterlistPermissions.CategoryType.DefaultType
                    isNoCatSelected = True
                End If
                ' Column 3 equal to 0 marks a row as public, and anything else as private. The
                ' flags are ORed together until selectedTypes equals DefaultType or Mixed. After
                ' that it is left alone.
                For i As Integer = 0 To rowCount - 1
                    If selectedTypes <> MasterlistPermissions.CategoryType.DefaultType _
                    AndAlso selectedTypes <> MasterlistPermissions.CategoryType.Mixed Then
                        If fg.ValueMatrix(fg.SelectedRow(i), 3) = 0 Then
                            selectedTypes = selectedTypes Or MasterlistPermissions.CategoryType.PublicOnly
                        Else
                            selectedTypes = selectedTypes Or MasterlistPermissions.CategoryType.PrivateOnly
                        End If
                    End If
                    ' Column 2 holds a check state. Unchecked rows count as outside the
                    ' masterlist, and every other state counts as inside it.
                    If fg.ValueMatrix(fg.SelectedRow(i), 2) = CheckState.Unchecked Then
                        selectedNoML += 1
                    Else
                        selectedML += 1
                    End If
                Next
                ' Example: three selected rows, two of them checked in column 2, give selectedML 2
                ' and selectedNoML 1. That makes isMLSelected and isNoMLSelected True and both
                ' "Only" flags False.
                isMLSelected = selectedML > 0
                isOnlyMLSelected = selectedML = rowCount
                isNoMLSelected = selectedNoML > 0
                isOnlyNoMLSelected = selectedNoML = rowCount
            End If
        End Sub
    End Class
#End Region

#Region " Drag and Drop Helper Classes "
    ''' <summary>
    ''' Drag payload that holds the dragged items, a target category and flags. It stands in as the
    ''' drag's IDataObject: every GetData overload returns the object itself, GetDataPresent is True
    ''' only once Category is set, the SetData overloads do nothing and GetFormats returns Nothing.
    ''' </summary>
    Private Class DragDropData
        Implements System.Windows.Forms.IDataObject
        Friend OutlookItems() As OutlookItem = Nothing
        Friend Category As Category = Nothing
        Friend DeleteAll As Boolean = False
        Friend Effect As DragDropEffects

        ''' <summary>
        ''' Copies the 1-based Collection into a 0-based array, so three items land at positions 0
        ''' to 2. With a Nothing or empty collection, OutlookItems stays Nothing instead of becoming
        ''' an empty array, so callers must test for Nothing. DirectCast throws if an element is not
        ''' an OutlookItem.
        ''' </summary>
        Friend Sub New(ByVal _Effect As System.Windows.Forms.DragDropEffects, ByVal _Items As Collection)
            Effect = _Effect
            If Not _Items Is Nothing AndAlso _Items.Count > 0 Then
                Dim arr(_Items.Count - 1) As OutlookItem
                For i As Integer = 1 To _Items.Count
                    arr(i - 1) = DirectCast(_Items(i), OutlookItem)
                Next
                OutlookItems = arr
            End If
        End Sub

        '********************************************************
        'Implements IDataObject - Used to fool the
        'PreviewKeyDown procedure of the Grid
        '********************************************************
        Public Function GetData(ByVal format As String) As Object Implements System.Windows.Forms.IDataObject.GetData
            Return Me
        End Function
        Public Function GetData(ByVal format As String, ByVal autoConvert As Boolean) As Object Implements System.Windows.Forms.IDataObject.GetData
            Return Me
        End Function
        Public Function GetData(ByVal format As System.Type) As Object Implements System.Windows.Forms.IDataObject.GetData
            Return Me
        End Function
        Public Function GetDataPresent(ByVal format As String) As Boolean Implements System.Windows.Forms.IDataObject.GetDataPresent
            ' Evaluated as (Category Is Nothing) = False, so the format argument is ignored and
            ' the answer depends only on whether a category is attached.
            Return Me.Category Is Nothing = False
        End Function
        Public Function GetDataPresent(ByVal format As String, ByVal autoConvert As Boolean) As Boolean Implements System.Windows.Forms.IDataObject.GetDataPresent
            Return Me.Category Is Nothing = False
        End Function
        Public Function GetDataPresent(ByVal format As System.Type) As Boolean Implements System.Windows.Forms.IDataObject.GetDataPresent
            Return Me.Category Is Nothing = False
        End Function
        Public Function GetFormats() As String() Implements System.Windows.Forms.IDataObject.GetFormats
            Return Nothing
        End Function
        Public Function GetFormats(ByVal autoConvert As Boolean) As String() Implements System.Windows.Forms.IDataObject.GetFormats
            Return Nothing
        End Function
        Public Sub SetData(ByVal data As Object) Implements System.Windows.Forms.IDataObject.SetData
        End Sub
        Public Sub SetData(ByVal format As String, ByVal autoConvert As Boolean, ByVal data As Object) Implements System.Windows.Forms.IDataObject.SetData
        End Sub
        Public Sub SetData(ByVal format As String, ByVal data As Object) Implements System.Windows.Forms.IDataObject.SetData
        End Sub
        Public Sub SetData(ByVal format As System.Type, ByVal data As Object) Implements System.Windows.Forms.IDataObject.SetData
        End Sub
    End Class
#End Region

#Region " Class FilePath "
    ''' <summary>
    ''' Holds a directory path. Assignment always runs QualifyPath on the incoming value before
    ''' storing it.
    ''' </summary>
    Private Class FilePath
        Private _Path As String
        Friend Property [Path]() As String
            Get
                Return _Path
            End Get
            Set(ByVal Value As String)
                PrideTor.Directory.QualifyPath(Value) 'Leave backslash on path
                _Path = Value
            End Set
        End Property
        ''' <summary>
        ''' Assigns through the property, so construction gets the same QualifyPath step. If that
        ''' throws, the exception is logged and _Path stays Nothing.
        ''' </summary>
        Friend Sub New(ByVal Dir As String)
            Try
                Path = Dir
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
    End Class
#End Region

End Class
