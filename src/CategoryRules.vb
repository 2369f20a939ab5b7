' Loads every Outlook store's rules that use categories into a four-level tree: a list of
' per-store rule sets, their rules, and each rule's three category name sets for action, condition
' and exception. Rename and remove requests walk down the tree and change only the sets that hold
' the name. A Changed flag set to True on any node is pushed up to each ancestor, while False is
' only set locally. Save then walks back down through the flagged nodes, writes their categories
' into the Outlook rule objects and saves each store's Rules collection.
Option Explicit On

Imports ol = Microsoft.Office.Interop.Outlook

Friend Class CategoryRulesList
    Private _Changed As Boolean = False
    ''' <summary>
    ''' Holds one CategoryRules per store that has at least one category rule, in store order and
    ''' 1-based.
    ''' </summary>
    Private _List As New Collection

    ''' <summary>
    ''' Loading fills category sets through Add, which raises Changed all the way up to this list,
    ''' so the flag is reset after loading. A load error is logged and whatever stores were read
    ''' before it are kept.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Try
            CreateList()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
        Me.Changed = False
    End Sub

    ''' <summary>
    ''' Walks stores 1 to Count and each store's rules 1 to Count, building a CategoryRule for each
    ''' rule that has an enabled category action, condition or exception with at least one category.
    ''' </summary>
    Private Sub CreateList()
        Dim assignRule As ol.AssignToCategoryRuleAction
        Dim catsArray As Array
        Dim type As CategoryRule.RuleType = CategoryRule.RuleType.None
        Dim condCat As ol.CategoryRuleCondition
        Dim nmsp As ol.NameSpace = PrideTor.Outlook.MsSession
        Dim i As Integer
        Dim iTotal As Integer
        Dim j As Integer
        Dim jTotal As Integer
        Dim item As CategoryRule = Nothing
        Dim olrule As ol.Rule = Nothing
        Dim olrules As ol.Rules
        Dim rules As CategoryRules
        Dim store As ol.Store
        Dim stores As ol.Stores

        stores = nmsp.Stores
        iTotal = stores.Count
        store = Nothing
        olrules = Nothing
        olrule = Nothing
        catsArray = Nothing
        assignRule = Nothing
        type = CategoryRule.RuleType.None
        rules = Nothing
        item = Nothing
        For i = 1 To iTotal
            rules = Nothing
            Try
                ' Reset before the call so a failed lookup leaves Nothing and the store is
                ' skipped, rather than reusing the previous store.
                store = Nothing
                store = stores.Item(i)
            Catch ex As Exception
                '	the mailbox has been removed
            End Try
            If Not store Is Nothing Then
                Try
                    ' A store whose GetRules throws leaves Nothing here and is skipped.
                    olrules = Nothing
                    olrules = store.GetRules
                Catch ex As Exception
                End Try
                If Not olrules Is Nothing Then
                    jTotal = olrules.Count
                    If jTotal <> 0 Then
                        ' Created for any store with rules, but kept only if at least one rule
                        ' qualifies.
                        rules = New CategoryRules(Me)
                        For j = 1 To jTotal
                            olrule = GetRule(olrules, j)
                            If Not olrule Is Nothing Then
                                assignRule = olrule.Actions.AssignToCategory
                                If assignRule.Enabled Then
                                    catsArray = assignRule.Categories
                                    If Not catsArray Is Nothing AndAlso catsArray.Length > 0 Then
                                        item = New CategoryRule(rules)
                                        item.ActionCategories.Categories = assignRule.Categories
                                        ' type gathers RuleType bits across the three checks, e.g.
                                        ' an action plus a condition gives 2 Or 1 = 3.
                                        type = CategoryRule.RuleType.Action
                                    End If
                                End If

                                condCat = olrule.Conditions.Category
                                If condCat.Enabled Then
                                    catsArray = condCat.Categories
                                    If Not catsArray Is Nothing AndAlso catsArray.Length > 0 Then
                                        ' The rule object is created by whichever check matches
                                        ' first and reused by the later ones.
                                        If item Is Nothing Then item = New CategoryRule(rules)
                                        item.ConditionCategories.Categories = condCat.Categories
                                        type = type Or CategoryRule.RuleType.Condition
                                    End If
                                End If

                                condCat = olrule.Exceptions.Category
                                If condCat.Enabled Then
                                    catsArray = condCat.Categories
                                    If Not catsArray Is Nothing AndAlso catsArray.Length > 0 Then
                                        If item Is Nothing Then item = New CategoryRule(rules)
                                        item.ExceptionCategories.Categories = condCat.Categories
                                        type = type Or CategoryRule.RuleType.Exception
                                    End If
                                End If

                                ' Any nonzero bit mask counts as True. The Changed resets undo the
                                ' flags that the Categories setters raised while loading.
                                If type Then
                                    item.ActionCategories.Changed = False
                                    item.ConditionCategories.Changed = False
                                    item.ExceptionCategories.Changed = False
                                    item.Changed = False
                                    item.SetOutlookRule(olrule, type)
                                    rules.Append(item)
                                    ' Both are reset so the next Outlook rule starts with no flags
                                    ' and a new object.
                                    type = CategoryRule.RuleType.None
                                    item = Nothing
                                End If
                            End If
                        Next
                    End If
                    If Not rules Is Nothing AndAlso rules.Count Then
                        ' The same Rules object is kept so that CategoryRules.Save can persist it.
                        rules.OutlookRules = olrules
                        rules.Changed = False
                        _List.Add(rules)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Forwards to every store's rules. Any exception ends the walk and is discarded without
    ''' logging.
    ''' </summary>
    Friend Sub RemoveCategory(ByVal Name As String)
        Dim rules As CategoryRules
        Dim i As Integer
        Dim iTotal As Integer

        Try
            rules = Nothing
            iTotal = _List.Count
            For i = 1 To iTotal
                rules = _List.Item(i)
                rules.RemoveCategory(Name)
            Next

        Catch ex As Exception

        End Try
    End Sub

    Friend Sub RenameCategory(ByVal OldName As String, ByVal NewName As String)
        Dim rules As CategoryRules
        Dim i As Integer
        Dim iTotal As Integer

        Try
            rules = Nothing
            iTotal = _List.Count
            For i = 1 To iTotal
                rules = _List.Item(i)
                rules.RenameCategory(OldName, NewName)
            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Does nothing unless some descendant raised Changed. If a store's save throws, the error is
    ''' logged, this flag stays True, and a later call tries again.
    ''' </summary>
    Friend Sub Save()
        Dim rules As CategoryRules
        Dim i As Integer
        Dim iTotal As Integer

        Try
            If Me.Changed Then
                rules = Nothing
                iTotal = _List.Count
                For i = 1 To iTotal
                    rules = _List.Item(i)
                    If rules.Changed Then rules.Save()
                Next
                Me.Changed = False
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Returns Nothing when Item throws, so CreateList skips that index.
    ''' </summary>
    Private Function GetRule(ByVal Rules As ol.Rules, ByVal Index As Integer) As ol.Rule
        Try
            GetRule = Rules.Item(Index)
        Catch ex As Exception
            GetRule = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Leaves the Changed flag as it is.
    ''' </summary>
    Friend Sub Clear()
        If _List.Count Then _List.Clear()
    End Sub

    Friend ReadOnly Property Count() As Integer
        Get
            Count = _List.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when index is greater than Count. An index below 1 is still passed on to the
    ''' Collection.
    ''' </summary>
    Default Friend ReadOnly Property Item(ByVal index As Integer) As CategoryRules
        Get
            If _List.Count >= index Then
                Return _List.Item(index)
            Else : Return Nothing
            End If
        End Get
    End Property

    Friend Property Changed() As Boolean
        Get
            Return _Changed
        End Get
        Set(ByVal value As Boolean)
            _Changed = value
        End Set
    End Property
End Class

''' <summary>
''' Holds the category rules of one store together with that store's Outlook Rules collection.
''' </summary>
Friend Class CategoryRules
    Private _Parent As CategoryRulesList
    Private _Changed As Boolean = False
    Private _List As New Collection
    ''' <summary>
    ''' Assigned by CategoryRulesList.CreateList. Save needs it set before any rule is saved.
    ''' </summary>
    Private _OutlookRules As ol.Rules = Nothing

    Friend Sub New(ByVal owner As CategoryRulesList)
        MyBase.New()

        Try
            _Parent = owner
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Friend Sub Append(ByVal child As CategoryRule)
        _List.Add(child)
    End Sub

    Friend Property OutlookRules() As ol.Rules
        Get
            Return _OutlookRules
        End Get
        Set(ByVal value As ol.Rules)
            _OutlookRules = value
        End Set
    End Property

    Friend Sub RemoveCategory(ByVal Name As String)
        Dim rule As CategoryRule
        Dim i As Integer
        Dim iTotal As Integer

        Try
            rule = Nothing
            iTotal = _List.Count
            For i = 1 To iTotal
                rule = _List.Item(i)
                rule.RemoveCategory(Name)
            Next

        Catch ex As Exception

        End Try
    End Sub

    Friend Sub RenameCategory(ByVal OldName As String, ByVal NewName As String)
        Dim rule As CategoryRule
        Dim i As Integer
        Dim iTotal As Integer

        Try
            rule = Nothing
            iTotal = _List.Count
            For i = 1 To iTotal
                rule = _List.Item(i)
                rule.RenameCategory(OldName, NewName)
            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes each changed rule into its Outlook rule and then saves the whole Rules collection
    ''' once per changed rule, so three changed rules cause three saves. If a save throws, the rule
    ''' is flagged changed again and the exception is rethrown. That also leaves this set's flag
    ''' True.
    ''' </summary>
    Friend Sub Save()
        Dim rule As CategoryRule
        Dim i As Integer
        Dim iTotal As Integer

        If Me.Changed Then
            rule = Nothing
            iTotal = _List.Count
            For i = 1 To iTotal
                rule = _List.Item(i)
                If rule.Changed Then
                    rule.Save()
                    Try
                        _OutlookRules.Save()
                    Catch ex As Exception
                        rule.Changed = True
                        Throw
                    End Try
                End If
            Next
            Me.Changed = False
        End If
    End Sub

    Friend Sub Clear()
        If _List.Count Then _List.Clear()
    End Sub

    Friend ReadOnly Property Count() As Integer
        Get
            Count = _List.Count
        End Get
    End Property

    Default Friend ReadOnly Property Item(ByVal index As Integer) As CategoryRule
        Get
            If _List.Count >= index Then
                Return _List.Item(index)
            Else : Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Setting True also marks the owning list. Setting False affects only this set.
    ''' </summary>
    Friend Property Changed() As Boolean
        Get
            Return _Changed
        End Get
        Set(ByVal value As Boolean)
            _Changed = value
            If _Changed Then _Parent.Changed = True
        End Set
    End Property

    Friend ReadOnly Property Parent() As CategoryRulesList
        Get
            Return _Parent
        End Get
    End Property
End Class

''' <summary>
''' Mirrors one Outlook rule's category lists. _AppliesTo records which of the three parts used
''' categories when the rule was loaded.
''' </summary>
Friend Class CategoryRule
    Private _Parent As CategoryRules
    Private _Changed As Boolean
    Private _OutlookRule As ol.Rule
    Private _ActionCategories As New CategoryRuleItems(Me)
    Private _ConditionCategories As New CategoryRuleItems(Me)
    Private _ExceptionCategories As New CategoryRuleItems(Me)
    Private _AppliesTo As RuleType = RuleType.None

    ''' <summary>
    ''' Bit flags that can be combined, e.g. Condition Or Exception = 5.
    ''' </summary>
    Friend Enum RuleType
        None = 0
        Condition = 1
        Action = 2
        [Exception] = 4
    End Enum

    Friend Sub New(ByVal owner As CategoryRules)
        MyBase.New()

        Try
            _Parent = owner
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Must be called before Name, ExecutionOrder or Save, because those read _OutlookRule.
    ''' </summary>
    Friend Sub SetOutlookRule(ByVal OutlookRule As ol.Rule, ByVal AppliesTo As RuleType)
        _OutlookRule = OutlookRule
        _AppliesTo = AppliesTo
    End Sub

    Friend ReadOnly Property ActionCategories() As CategoryRuleItems
        Get
            Return _ActionCategories
        End Get
    End Property

    Friend ReadOnly Property ConditionCategories() As CategoryRuleItems
        Get
            Return _ConditionCategories
        End Get
    End Property

    Friend ReadOnly Property ExceptionCategories() As CategoryRuleItems
        Get
            Return _ExceptionCategories
        End Get
    End Property

    ''' <summary>
    ''' Read live from the Outlook rule each time.
    ''' </summary>
    Friend ReadOnly Property ExecutionOrder() As Integer
        Get
            Return _OutlookRule.ExecutionOrder
        End Get
    End Property

    ''' <summary>
    ''' Bitwise test that is true if any bit is shared. With _AppliesTo = 3, IsType(Action) gives 3
    ''' And 2 = 2, which is True, and IsType(Exception) gives 3 And 4 = 0, which is False.
    ''' </summary>
    Friend Function IsType(ByVal RuleType As RuleType) As Boolean
        Return (_AppliesTo And RuleType)
    End Function

    Friend ReadOnly Property Name() As String
        Get
            Return _OutlookRule.Name
        End Get
    End Property

    ''' <summary>
    ''' Each set marks itself changed only if it held the name. Exceptions are discarded.
    ''' </summary>
    Friend Sub RemoveCategory(ByVal Name As String)
        Try
            ActionCategories.Remove(Name)
            ConditionCategories.Remove(Name)
            ExceptionCategories.Remove(Name)

        Catch ex As Exception

        End Try
    End Sub

    Friend Sub RenameCategory(ByVal OldName As String, ByVal NewName As String)
        Try
            ActionCategories.Rename(OldName, NewName)
            ConditionCategories.Rename(OldName, NewName)
            ExceptionCategories.Rename(OldName, NewName)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' For each changed set, replaces the whole category array of the matching Outlook condition,
    ''' action or exception with the set's current names, then clears that set's flag. Persisting to
    ''' Outlook is left to CategoryRules.Save, which calls Rules.Save afterwards.
    ''' </summary>
    Friend Sub Save()
        Dim col As CategoryRuleItems
        Dim cond As ol.CategoryRuleCondition
        Dim cnds As ol.RuleConditions
        Dim action As ol.AssignToCategoryRuleAction
        Dim actions As ol.RuleActions

        If Me.Changed Then
            col = ConditionCategories
            If col.Changed Then
                cnds = _OutlookRule.Conditions
                cond = cnds.Category
                cond.Categories = col.Categories
                col.Changed = False
            End If

            col = ActionCategories
            If col.Changed Then
                actions = _OutlookRule.Actions
                action = actions.AssignToCategory
                action.Categories = col.Categories
                col.Changed = False
            End If

            col = ExceptionCategories
            If col.Changed Then
                cnds = _OutlookRule.Exceptions
                cond = cnds.Category
                cond.Categories = col.Categories
                col.Changed = False
            End If

            Me.Changed = False
        End If
    End Sub

    ''' <summary>
    ''' Setting True also marks the owning CategoryRules and, through it, the list.
    ''' </summary>
    Friend Property Changed() As Boolean
        Get
            Return _Changed
        End Get
        Set(ByVal value As Boolean)
            _Changed = value
            If _Changed Then _Parent.Changed = True
        End Set
    End Property

    Friend ReadOnly Property Parent() As CategoryRules
        Get
            Return _Parent
        End Get
    End Property
End Class

''' <summary>
''' An ordered set of category names, each stored under itself as its Collection key. Collection
''' keys compare without regard to case, so "Work" and "work" count as one entry.
''' </summary>
Friend Class CategoryRuleItems
    Private _Parent As CategoryRule
    Private _List As New Collection
    Private _Changed As Boolean
    ''' <summary>
    ''' True only inside Rename, so that the inner Remove and Add do not each raise Changed.
    ''' </summary>
    Private _RenameRuns As Boolean

    ''' <summary>
    ''' A name that is already present is ignored. Any exception from the Collection is discarded.
    ''' </summary>
    Friend Sub Add(ByVal Name As String)
        Try
            If Not Me(Name) Then
                _List.Add(Name, Name)
                If Not _RenameRuns Then Me.Changed = True
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The getter copies the 1-based Collection into a new zero-based array, e.g. entries A,B
    ''' become result(0)=A and result(1)=B. An empty set gives a zero-length array. The setter adds
    ''' names to the existing entries without clearing them first and ignores Nothing.
    ''' </summary>
    Friend Property Categories() As String()
        Get
            Dim result As Array
            Dim i As Integer
            Dim iTotal As Integer

            result = Array.CreateInstance(GetType(String), Me.Count)
            Try
                If Me.Count Then
                    iTotal = Me.Count - 1
                    For i = 0 To iTotal
                        result(i) = _List(i + 1)
                    Next
                End If
            Catch ex As Exception

            End Try
            Categories = result
        End Get
        Set(ByVal value As String())
            Dim iTotal As Integer
            Dim i As Integer

            Try
                If Not value Is Nothing Then
                    iTotal = value.Length - 1
                    For i = 0 To iTotal
                        Add(value(i))
                    Next
                End If

            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Does nothing unless OldName is present. NewName is appended at the end, and if it is already
    ''' present the set just loses OldName. Changed is raised once whether or not the contents
    ''' differ.
    ''' </summary>
    Friend Sub Rename(ByVal OldName As String, ByVal NewName As String)
        Try
            If Me(OldName) Then
                _RenameRuns = True
                Me.Remove(OldName)
                Me.Add(NewName)
                Me.Changed = True
                _RenameRuns = False
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Setting True also marks the owning CategoryRule and, through it, every ancestor.
    ''' </summary>
    Friend Property Changed() As Boolean
        Get
            Return _Changed
        End Get
        Set(ByVal value As Boolean)
            _Changed = value
            If _Changed Then _Parent.Changed = True
        End Set
    End Property

    Friend ReadOnly Property Count() As Integer
        Get
            Count = _List.Count
        End Get
    End Property

    ''' <summary>
    ''' Default property, so Me(Name) in Add and Rename means a membership test.
    ''' </summary>
    Default Friend ReadOnly Property Contains(ByVal key As String) As Boolean
        Get
            Return _List.Contains(key)
        End Get
    End Property

    ''' <summary>
    ''' Absent keys are ignored and do not raise Changed.
    ''' </summary>
    Friend Sub Remove(ByVal key As String)
        If _List.Contains(key) Then
            _List.Remove(key)
            If Not _RenameRuns Then Me.Changed = True
        End If
    End Sub

    Friend ReadOnly Property Parent() As CategoryRule
        Get
            Return _Parent
        End Get
    End Property

    Friend Sub New(ByVal owner As CategoryRule)
        MyBase.New()

        Try
            _Parent = owner
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub
End Class
