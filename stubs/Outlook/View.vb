' Part of the Outlook stand-in (host program) for running the add-in without Outlook.
' Folder views with their filters, and the filter language of View.Filter and Items.Find
' (DASL as "urn:schemas-microsoft-com:office:office#Keywords" = 'x', or Jet as [Email1Address]='x').

Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Outlook

#Region "Views"

    ''' <summary>
    ''' The views of one folder; one of them is the current view.
    ''' </summary>
    Public Class Views
        Implements IEnumerable

        Private ReadOnly _Folder As Folder
        Private ReadOnly _List As New List(Of View)
        Private _Current As View

        Friend Sub New(folder As Folder)
            _Folder = folder
        End Sub

        Public ReadOnly Property Parent As Object
            Get
                Return _Folder
            End Get
        End Property

        Friend ReadOnly Property Folder As Folder
            Get
                Return _Folder
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _List.Count
            End Get
        End Property

        ''' <summary>
        ''' By 1-based position or by name; Nothing when the folder has no view of that name.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Object) As View
            Get
                If TypeOf Index Is String Then
                    For Each v As View In _List
                        If String.Equals(v.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return v
                    Next
                    Return Nothing
                End If
                Return _List(CInt(Index) - 1)
            End Get
        End Property

        Friend Property Current As View
            Get
                Return _Current
            End Get
            Set(value As View)
                _Current = value
            End Set
        End Property

        Friend Sub Add(v As View)
            _List.Add(v)
        End Sub

        Friend Sub Load(ve As XElement)
            Dim v As New View(Me, Mailbox.Attr(ve, "name", "View"))
            v.FilterText = Mailbox.Attr(ve, "filter", "")
            If Mailbox.Attr(ve, "shared", "false") = "true" Then v.SaveOption = OlViewSaveOption.olViewSaveOptionAllFoldersOfType
            _List.Add(v)
            If Mailbox.Attr(ve, "current", "false") = "true" Then _Current = v
        End Sub

        ''' <summary>
        ''' Every folder has at least its standard view, and a current view.
        ''' </summary>
        Friend Sub EnsureDefault()
            If _List.Count = 0 Then _List.Add(New View(Me, StandardViewName(_Folder.DefaultItemType)))
            If _Current Is Nothing Then _Current = _List(0)
        End Sub

        Private Shared Function StandardViewName(type As OlItemType) As String
            Select Case type
                Case OlItemType.olAppointmentItem : Return "Calendar"
                Case OlItemType.olContactItem, OlItemType.olDistributionListItem : Return "Phone List"
                Case OlItemType.olTaskItem : Return "Simple List"
                Case OlItemType.olNoteItem : Return "Icon"
                Case OlItemType.olJournalItem : Return "Timeline"
                Case Else : Return "Compact"
            End Select
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _List.ToArray().GetEnumerator()
        End Function

    End Class

#End Region

#Region "View"

    ''' <summary>
    ''' A view of a folder. Its Filter really filters the explorer's item list once the view is
    ''' applied (Apply) or stored (Save). A view saved for all folders of a type exists in each such
    ''' folder of the store, and Save carries its filter to all of them.
    ''' </summary>
    Public Class View

        Private ReadOnly _Views As Views
        Friend FilterText As String = ""
        Friend SaveOption As OlViewSaveOption = OlViewSaveOption.olViewSaveOptionThisFolderOnlyMe

        Friend Sub New(views As Views, name As String)
            _Views = views
            Me.Name = name
        End Sub

        Public Property Name As String

        Public Property Filter As String
            Get
                Return FilterText
            End Get
            Set(value As String)
                FilterText = If(value, "")
            End Set
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Return _Views
            End Get
        End Property

        ''' <summary>
        ''' A new view with this view's settings under another name.
        ''' </summary>
        Public Function Copy(Name As String, Optional SaveOption As OlViewSaveOption = OlViewSaveOption.olViewSaveOptionThisFolderEveryone) As View
            Dim folder As Folder = _Views.Folder
            Dim result As View = Nothing
            For Each f As Folder In TargetFolders(folder, SaveOption)
                Dim v As View = f.Views(Name)
                If v Is Nothing Then
                    v = New View(f.Views, Name)
                    f.Views.Add(v)
                End If
                v.FilterText = FilterText
                v.SaveOption = SaveOption
                If f Is folder Then result = v
            Next
            Return result
        End Function

        ''' <summary>
        ''' Stores the view; a shared view carries its filter to the other folders of the type.
        ''' Explorers showing a folder with this view refresh their list.
        ''' </summary>
        Public Sub Save()
            Dim folder As Folder = _Views.Folder
            For Each f As Folder In TargetFolders(folder, SaveOption)
                Dim v As View = f.Views(Name)
                If v IsNot Nothing Then
                    v.FilterText = FilterText
                    If f.CurrentView Is v Then f.Store.Mailbox.RaiseViewChanged(f, False)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Makes this the folder's current view; explorers showing the folder filter their list and
        ''' raise ViewSwitch.
        ''' </summary>
        Public Sub Apply()
            Dim folder As Folder = _Views.Folder
            _Views.Current = Me
            folder.Store.Mailbox.RaiseViewChanged(folder, True)
        End Sub

        Private Shared Function TargetFolders(folder As Folder, saveOption As OlViewSaveOption) As List(Of Folder)
            If saveOption <> OlViewSaveOption.olViewSaveOptionAllFoldersOfType Then Return New List(Of Folder) From {folder}
            Return folder.Store.AllFolders().Where(Function(f) f.DefaultItemType = folder.DefaultItemType AndAlso f.ParentFolder IsNot Nothing).ToList()
        End Function

        ''' <summary>
        ''' A new folder gets the views that are saved for all folders of its type.
        ''' </summary>
        Friend Shared Sub CopySharedViews(folder As Folder)
            For Each f As Folder In TargetFolders(folder, OlViewSaveOption.olViewSaveOptionAllFoldersOfType)
                If f Is folder Then Continue For
                For Each v As View In f.Views
                    If v.SaveOption = OlViewSaveOption.olViewSaveOptionAllFoldersOfType AndAlso folder.Views(v.Name) Is Nothing Then
                        Dim c As New View(folder.Views, v.Name)
                        c.FilterText = v.FilterText
                        c.SaveOption = v.SaveOption
                        folder.Views.Add(c)
                    End If
                Next
            Next
        End Sub

        Friend Function ToXml(isCurrent As Boolean) As XElement
            Dim ve As New XElement("view", New XAttribute("name", Name))
            If FilterText.Length > 0 Then ve.Add(New XAttribute("filter", FilterText))
            If SaveOption = OlViewSaveOption.olViewSaveOptionAllFoldersOfType Then ve.Add(New XAttribute("shared", "true"))
            If isCurrent Then ve.Add(New XAttribute("current", "true"))
            Return ve
        End Function

        ''' <summary>
        ''' True when the item passes this view's filter (no filter: every item).
        ''' </summary>
        Friend Function Shows(item As OutlookItemBase) As Boolean
            If FilterText.Length = 0 Then Return True
            Return ItemFilter.Parse(FilterText).Matches(item)
        End Function

    End Class

#End Region

#Region "ItemFilter"

    ''' <summary>
    ''' A parsed filter expression: comparisons joined with AND, OR, NOT and parentheses.
    ''' Keywords (Categories) is multi-valued: = is true when one category equals the value, &lt;&gt;
    ''' when none does, LIKE when one matches the pattern (% and _ as wildcards), IS NULL when the
    ''' item has no category.
    ''' </summary>
    Friend MustInherit Class ItemFilter

        Friend MustOverride Function Matches(item As OutlookItemBase) As Boolean

        Private Class AndNode
            Inherits ItemFilter
            Friend A, B As ItemFilter
            Friend Overrides Function Matches(item As OutlookItemBase) As Boolean
                Return A.Matches(item) AndAlso B.Matches(item)
            End Function
        End Class

        Private Class OrNode
            Inherits ItemFilter
            Friend A, B As ItemFilter
            Friend Overrides Function Matches(item As OutlookItemBase) As Boolean
                Return A.Matches(item) OrElse B.Matches(item)
            End Function
        End Class

        Private Class NotNode
            Inherits ItemFilter
            Friend A As ItemFilter
            Friend Overrides Function Matches(item As OutlookItemBase) As Boolean
                Return Not A.Matches(item)
            End Function
        End Class

        Private Class Comparison
            Inherits ItemFilter
            Friend PropName As String
            Friend Op As String
            Friend Value As String

            Friend Overrides Function Matches(item As OutlookItemBase) As Boolean
                Dim key As String = PropName
                Dim cut As Integer = Math.Max(key.LastIndexOf("#"c), Math.Max(key.LastIndexOf(":"c), key.LastIndexOf("/"c)))
                If cut >= 0 Then key = key.Substring(cut + 1)
                If key.Equals("Keywords", StringComparison.OrdinalIgnoreCase) OrElse key.Equals("Categories", StringComparison.OrdinalIgnoreCase) Then
                    Dim cats As String() = item.Categories.Split(New Char() {","c, ";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(c) c.Trim()).Where(Function(c) c.Length > 0).ToArray()
                    Select Case Op
                        Case "ISNULL" : Return cats.Length = 0
                        Case "=" : Return cats.Any(Function(c) String.Equals(c, Value, StringComparison.OrdinalIgnoreCase))
                        Case "<>" : Return Not cats.Any(Function(c) String.Equals(c, Value, StringComparison.OrdinalIgnoreCase))
                        Case "LIKE" : Return cats.Any(Function(c) IsLike(c, Value))
                        Case Else : Return False
                    End Select
                End If
                Dim p As System.Reflection.PropertyInfo = item.GetType().GetProperty(key, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.IgnoreCase)
                Dim v As Object = If(p Is Nothing, Nothing, p.GetValue(item, Nothing))
                If Op = "ISNULL" Then Return v Is Nothing OrElse (TypeOf v Is String AndAlso CStr(v).Length = 0)
                If v Is Nothing Then Return False
                If Op = "LIKE" Then Return IsLike(CStr(v), Value)
                Dim cmp As Integer
                If TypeOf v Is Date Then
                    Dim d As Date
                    If Not Date.TryParse(Value, CultureInfo.InvariantCulture, DateTimeStyles.AssumeLocal, d) AndAlso
                       Not Date.TryParse(Value, CultureInfo.CurrentCulture, DateTimeStyles.AssumeLocal, d) Then Return False
                    cmp = CDate(v).CompareTo(d)
                ElseIf TypeOf v Is Boolean Then
                    cmp = If(CBool(v) = (Value.Equals("true", StringComparison.OrdinalIgnoreCase) OrElse Value = "1" OrElse Value = "-1"), 0, 1)
                ElseIf TypeOf v Is Integer OrElse TypeOf v Is Double OrElse v.GetType().IsEnum Then
                    Dim n As Double
                    If Not Double.TryParse(Value, NumberStyles.Any, CultureInfo.InvariantCulture, n) Then Return False
                    cmp = CDbl(v).CompareTo(n)
                Else
                    cmp = String.Compare(CStr(v), Value, StringComparison.OrdinalIgnoreCase)
                End If
                Select Case Op
                    Case "=" : Return cmp = 0
                    Case "<>" : Return cmp <> 0
                    Case "<" : Return cmp < 0
                    Case ">" : Return cmp > 0
                    Case "<=" : Return cmp <= 0
                    Case ">=" : Return cmp >= 0
                End Select
                Return False
            End Function

            Private Shared Function IsLike(text As String, pattern As String) As Boolean
                Dim rx As String = "^" & Regex.Escape(pattern).Replace("%", ".*").Replace("_", ".") & "$"
                Return Regex.IsMatch(text, rx, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            End Function
        End Class

#Region "Parser"

        Private _Tokens As List(Of String)
        Private _Pos As Integer

        Friend Shared Function Parse(text As String) As ItemFilter
            Dim t As String = If(text, "").Trim()
            If t.StartsWith("@SQL=", StringComparison.OrdinalIgnoreCase) Then t = t.Substring(5)
            Dim p As New Parser()
            p._Tokens = Tokenize(t)
            p._Pos = 0
            Dim result As ItemFilter = p.ParseOr()
            If p._Pos < p._Tokens.Count Then Throw New ArgumentException("Invalid filter: " & text)
            Return result
        End Function

        Private Class Parser
            Inherits ItemFilter
            Friend Overrides Function Matches(item As OutlookItemBase) As Boolean
                Return True
            End Function
        End Class

        Private Function Peek() As String
            If _Pos < _Tokens.Count Then Return _Tokens(_Pos)
            Return ""
        End Function

        Private Function IsWord(w As String) As Boolean
            Return String.Equals(Peek(), w, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Function ParseOr() As ItemFilter
            Dim left As ItemFilter = ParseAnd()
            Do While IsWord("OR")
                _Pos += 1
                left = New OrNode With {.A = left, .B = ParseAnd()}
            Loop
            Return left
        End Function

        Private Function ParseAnd() As ItemFilter
            Dim left As ItemFilter = ParseNot()
            Do While IsWord("AND")
                _Pos += 1
                left = New AndNode With {.A = left, .B = ParseNot()}
            Loop
            Return left
        End Function

        Private Function ParseNot() As ItemFilter
            If IsWord("NOT") Then
                _Pos += 1
                Return New NotNode With {.A = ParseNot()}
            End If
            If Peek() = "(" Then
                _Pos += 1
                Dim inner As ItemFilter = ParseOr()
                If Peek() <> ")" Then Throw New ArgumentException("Missing ')' in filter.")
                _Pos += 1
                Return inner
            End If
            Return ParseComparison()
        End Function

        Private Function ParseComparison() As ItemFilter
            Dim prop As String = Peek()
            If Not (prop.StartsWith("[") OrElse prop.StartsWith("""")) Then Throw New ArgumentException("Property expected in filter: " & prop)
            _Pos += 1
            Dim cmp As New Comparison With {.PropName = prop.Substring(1, prop.Length - 2)}
            If IsWord("IS") Then
                _Pos += 1
                Dim negate As Boolean = False
                If IsWord("NOT") Then negate = True : _Pos += 1
                If Not IsWord("NULL") Then Throw New ArgumentException("NULL expected in filter.")
                _Pos += 1
                cmp.Op = "ISNULL"
                If negate Then Return New NotNode With {.A = cmp}
                Return cmp
            End If
            Dim negateLike As Boolean = False
            If IsWord("NOT") Then negateLike = True : _Pos += 1
            If IsWord("LIKE") Then
                cmp.Op = "LIKE"
            Else
                cmp.Op = Peek()
                If Not {"=", "<>", "<", ">", "<=", ">="}.Contains(cmp.Op) Then Throw New ArgumentException("Operator expected in filter: " & cmp.Op)
            End If
            _Pos += 1
            Dim v As String = Peek()
            _Pos += 1
            If v.StartsWith("'") Then v = v.Substring(1, v.Length - 2).Replace("''", "'")
            cmp.Value = v
            If negateLike Then Return New NotNode With {.A = cmp}
            Return cmp
        End Function

        Private Shared Function Tokenize(t As String) As List(Of String)
            Dim list As New List(Of String)
            Dim i As Integer = 0
            Do While i < t.Length
                Dim c As Char = t(i)
                If Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf c = "("c OrElse c = ")"c Then
                    list.Add(c) : i += 1
                ElseIf c = "["c Then
                    Dim e As Integer = t.IndexOf("]"c, i)
                    list.Add(t.Substring(i, e - i + 1)) : i = e + 1
                ElseIf c = """"c Then
                    Dim e As Integer = t.IndexOf(""""c, i + 1)
                    list.Add(t.Substring(i, e - i + 1)) : i = e + 1
                ElseIf c = "'"c Then
                    Dim e As Integer = i + 1
                    Do
                        e = t.IndexOf("'"c, e)
                        If e < 0 Then Throw New ArgumentException("Unterminated string in filter.")
                        If e + 1 < t.Length AndAlso t(e + 1) = "'"c Then e += 2 Else Exit Do
                    Loop
                    list.Add(t.Substring(i, e - i + 1)) : i = e + 1
                ElseIf "<>=".IndexOf(c) >= 0 Then
                    Dim op As String = c
                    If i + 1 < t.Length AndAlso "<>=".IndexOf(t(i + 1)) >= 0 Then op &= t(i + 1)
                    list.Add(op) : i += op.Length
                Else
                    Dim s As Integer = i
                    Do While i < t.Length AndAlso Not Char.IsWhiteSpace(t(i)) AndAlso "()[]""'<>=".IndexOf(t(i)) < 0
                        i += 1
                    Loop
                    list.Add(t.Substring(s, i - s))
                End If
            Loop
            Return list
        End Function

#End Region

    End Class

#End Region

End Namespace
