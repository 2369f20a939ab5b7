' Part of the Outlook stand-in (host program) for running the add-in without Outlook.
' Outlook rules of a store. Conditions: categories, subject words, sender address words;
' the action the add-in uses: assign to categories. Execute really assigns them.

Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Outlook

    ''' <summary>
    ''' The rules of a store as GetRules returns them: a working copy that Save writes back.
    ''' </summary>
    Public Class Rules
        Implements IEnumerable

        Private ReadOnly _Store As Store
        Private ReadOnly _List As New List(Of Rule)

        Friend Sub New(store As Store)
            _Store = store
            For Each r As Rule In store.RuleList
                _List.Add(r.Clone())
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _List.Count
            End Get
        End Property

        ''' <summary>
        ''' By 1-based position or by name.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Object) As Rule
            Get
                If TypeOf Index Is String Then
                    Return _List.FirstOrDefault(Function(r) String.Equals(r.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                End If
                Return _List(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>
        ''' Stores the changed rules in the store.
        ''' </summary>
        Public Sub Save(Optional ShowProgress As Object = Nothing)
            _Store.RuleList.Clear()
            For Each r As Rule In _List
                _Store.RuleList.Add(r.Clone())
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _List.GetEnumerator()
        End Function

    End Class

    Public Class Rule

        Private ReadOnly _Store As Store
        Private _Actions As New RuleActions()
        Private _Conditions As New RuleConditions()
        Private _Exceptions As New RuleConditions()

        Friend Sub New(store As Store)
            _Store = store
        End Sub

        Public Property Name As String = ""
        Public Property ExecutionOrder As Integer = 1
        Public Property Enabled As Boolean = True

        Public ReadOnly Property Actions As RuleActions
            Get
                Return _Actions
            End Get
        End Property

        Public ReadOnly Property Conditions As RuleConditions
            Get
                Return _Conditions
            End Get
        End Property

        Public ReadOnly Property Exceptions As RuleConditions
            Get
                Return _Exceptions
            End Get
        End Property

        ''' <summary>
        ''' Runs the rule over the items of a folder (default: the store's Inbox): every item that
        ''' meets the conditions and no exception gets the action's categories and is saved.
        ''' </summary>
        Public Sub Execute(Optional ShowProgress As Object = Nothing, Optional Folder As Object = Nothing, Optional IncludeSubfolders As Object = Nothing, Optional RuleExecuteOption As Object = Nothing)
            If Not _Actions.AssignToCategory.Enabled Then Return
            Dim target As Folder = TryCast(Folder, Folder)
            If target Is Nothing Then target = _Store.GetDefaultFolder(OlDefaultFolders.olFolderInbox)
            If target Is Nothing Then Return
            Dim folders As New List(Of Folder) From {target}
            If IncludeSubfolders IsNot Nothing AndAlso Not TypeOf IncludeSubfolders Is System.Reflection.Missing AndAlso CBool(IncludeSubfolders) Then
                folders = target.Store.AllFolders().Where(Function(f) f Is target OrElse f.FolderPath.StartsWith(target.FolderPath & "\")).ToList()
            End If
            Dim add As String() = _Actions.AssignToCategory.Values
            For Each f As Folder In folders
                For Each it As OutlookItemBase In f.ItemList.ToArray()
                    If Not _Conditions.Matches(it, True) OrElse _Exceptions.Matches(it, False) Then Continue For
                    Dim cats As List(Of String) = it.Categories.Split(New Char() {","c, ";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(c) c.Trim()).Where(Function(c) c.Length > 0).ToList()
                    Dim changed As Boolean = False
                    For Each c As String In add
                        If Not cats.Any(Function(x) String.Equals(x, c, StringComparison.OrdinalIgnoreCase)) Then
                            cats.Add(c)
                            changed = True
                        End If
                    Next
                    If changed Then
                        it.Categories = String.Join(", ", cats)
                        it.Save()
                    End If
                Next
            Next
        End Sub

        Friend Function Clone() As Rule
            Dim r As New Rule(_Store) With {.Name = Name, .ExecutionOrder = ExecutionOrder, .Enabled = Enabled}
            r._Actions = _Actions.Clone()
            r._Conditions = _Conditions.Clone()
            r._Exceptions = _Exceptions.Clone()
            Return r
        End Function

#Region "Mailbox file"

        ''' <summary>
        ''' &lt;rule name order enabled&gt; with &lt;condition|exception kind="category|subject|from" values="a;b"/&gt;
        ''' and &lt;action kind="assignToCategory" values="a;b"/&gt;.
        ''' </summary>
        Friend Shared Function Load(store As Store, re As XElement) As Rule
            Dim r As New Rule(store)
            r.Name = Mailbox.Attr(re, "name", "")
            r.ExecutionOrder = CInt(Mailbox.Attr(re, "order", "1"))
            r.Enabled = Mailbox.Attr(re, "enabled", "true") = "true"
            For Each e As XElement In re.Elements("condition")
                r._Conditions.Load(e)
            Next
            For Each e As XElement In re.Elements("exception")
                r._Exceptions.Load(e)
            Next
            For Each e As XElement In re.Elements("action")
                If Mailbox.Attr(e, "kind", "") = "assignToCategory" Then r._Actions.AssignToCategory.SetValues(Mailbox.Attr(e, "values", ""))
            Next
            Return r
        End Function

        Friend Function ToXml() As XElement
            Dim re As New XElement("rule",
                New XAttribute("name", Name),
                New XAttribute("order", ExecutionOrder),
                New XAttribute("enabled", If(Enabled, "true", "false")))
            _Conditions.AddXml(re, "condition")
            _Exceptions.AddXml(re, "exception")
            If _Actions.AssignToCategory.Enabled Then
                re.Add(New XElement("action", New XAttribute("kind", "assignToCategory"), New XAttribute("values", String.Join(";", _Actions.AssignToCategory.Values))))
            End If
            Return re
        End Function

#End Region

    End Class

    Public Class RuleActions

        Private _Assign As New AssignToCategoryRuleAction()

        Public ReadOnly Property AssignToCategory As AssignToCategoryRuleAction
            Get
                Return _Assign
            End Get
        End Property

        Friend Function Clone() As RuleActions
            Dim a As New RuleActions()
            a._Assign.CopyFrom(_Assign)
            Return a
        End Function

    End Class

    ''' <summary>
    ''' Conditions (or exceptions) of a rule. The add-in reads and writes the category condition;
    ''' subject and sender words come from the mailbox file.
    ''' </summary>
    Public Class RuleConditions

        Private ReadOnly _Category As New CategoryRuleCondition()
        Private ReadOnly _Subject As New CategoryRuleCondition()
        Private ReadOnly _From As New CategoryRuleCondition()

        Public ReadOnly Property Category As CategoryRuleCondition
            Get
                Return _Category
            End Get
        End Property

        ''' <summary>
        ''' For conditions (all enabled ones must hold; none enabled holds for every item) or for
        ''' exceptions (any enabled one holds).
        ''' </summary>
        Friend Function Matches(item As OutlookItemBase, allMustHold As Boolean) As Boolean
            Dim results As New List(Of Boolean)
            If _Category.Enabled Then
                Dim cats As String() = item.Categories.Split(New Char() {","c, ";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(c) c.Trim()).ToArray()
                results.Add(_Category.Values.Any(Function(v) cats.Any(Function(c) String.Equals(c, v, StringComparison.OrdinalIgnoreCase))))
            End If
            If _Subject.Enabled Then results.Add(_Subject.Values.Any(Function(v) item.Subject.IndexOf(v, StringComparison.OrdinalIgnoreCase) >= 0))
            If _From.Enabled Then results.Add(_From.Values.Any(Function(v) item.SenderEmailAddress.IndexOf(v, StringComparison.OrdinalIgnoreCase) >= 0 OrElse item.SenderName.IndexOf(v, StringComparison.OrdinalIgnoreCase) >= 0))
            If allMustHold Then Return results.All(Function(b) b)
            Return results.Any(Function(b) b)
        End Function

        Friend Sub Load(e As XElement)
            Dim values As String = Mailbox.Attr(e, "values", "")
            Select Case Mailbox.Attr(e, "kind", "")
                Case "category" : _Category.SetValues(values)
                Case "subject" : _Subject.SetValues(values)
                Case "from" : _From.SetValues(values)
            End Select
        End Sub

        Friend Sub AddXml(re As XElement, elementName As String)
            For Each kv As KeyValuePair(Of String, CategoryRuleCondition) In {New KeyValuePair(Of String, CategoryRuleCondition)("category", _Category), New KeyValuePair(Of String, CategoryRuleCondition)("subject", _Subject), New KeyValuePair(Of String, CategoryRuleCondition)("from", _From)}
                If kv.Value.Enabled Then re.Add(New XElement(elementName, New XAttribute("kind", kv.Key), New XAttribute("values", String.Join(";", kv.Value.Values))))
            Next
        End Sub

        Friend Function Clone() As RuleConditions
            Dim c As New RuleConditions()
            c._Category.CopyFrom(_Category)
            c._Subject.CopyFrom(_Subject)
            c._From.CopyFrom(_From)
            Return c
        End Function

    End Class

    ''' <summary>
    ''' Category list of a rule part; Categories is an array of names as in Outlook.
    ''' </summary>
    Public Class CategoryRuleCondition

        Friend Values As String() = New String() {}

        Public Property Enabled As Boolean

        Public Property Categories As Object
            Get
                Return Values.Clone()
            End Get
            Set(value As Object)
                Values = ToStrings(value)
            End Set
        End Property

        Friend Sub SetValues(text As String)
            Values = text.Split(";"c).Select(Function(s) s.Trim()).Where(Function(s) s.Length > 0).ToArray()
            Enabled = Values.Length > 0
        End Sub

        Friend Sub CopyFrom(other As CategoryRuleCondition)
            Values = CType(other.Values.Clone(), String())
            Enabled = other.Enabled
        End Sub

        Friend Shared Function ToStrings(value As Object) As String()
            If value Is Nothing Then Return New String() {}
            If TypeOf value Is String Then Return CStr(value).Split(New Char() {","c, ";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) s.Trim()).ToArray()
            Dim list As New List(Of String)
            For Each o As Object In CType(value, IEnumerable)
                If o IsNot Nothing Then list.Add(CStr(o))
            Next
            Return list.ToArray()
        End Function

    End Class

    Public Class AssignToCategoryRuleAction

        Friend Values As String() = New String() {}

        Public Property Enabled As Boolean

        Public Property Categories As Object
            Get
                Return Values.Clone()
            End Get
            Set(value As Object)
                Values = CategoryRuleCondition.ToStrings(value)
            End Set
        End Property

        Friend Sub SetValues(text As String)
            Values = text.Split(";"c).Select(Function(s) s.Trim()).Where(Function(s) s.Length > 0).ToArray()
            Enabled = Values.Length > 0
        End Sub

        Friend Sub CopyFrom(other As AssignToCategoryRuleAction)
            Values = CType(other.Values.Clone(), String())
            Enabled = other.Enabled
        End Sub

    End Class

End Namespace
