' Groups the category lists for one synchronization pass: the categories and groups read from an
' import file, the added, edited and deleted categories and groups, and the new masterlist and
' group lists. The constructor creates every list up front. The HasChanged properties count the
' added, edited and deleted lists to tell whether anything needs applying.
Option Explicit On
Option Strict On
Friend Class SyncLists

    ''' <summary>
    ''' Each list is created once in the constructor and exposed through a ReadOnly property, so
    ''' callers fill and read the same instances instead of replacing them.
    ''' </summary>
    Private _ImportFileCategories As CategoryList
    Private _ImportFileCategoryGroups As CategoryList
    Private _AddedCategories As CategoryList
    Private _EditedCategories As CategoryList
    Private _DeletedCategories As CategoryList
    Private _AddedCategoryGroups As CategoryList
    Private _EditedCategoryGroups As CategoryList
    Private _DeletedCategoryGroups As CategoryList
    Private _NewMasterlist As CategoryList
    Private _NewGroups As CategoryList


    ''' <summary>
    ''' True when any category or group list of added, edited or deleted items is non-empty.
    ''' </summary>
    Friend ReadOnly Property HasChangedItems() As Boolean
        Get
            Return Me.HasChangedCategories Or Me.HasChangedCategoryGroups
        End Get
    End Property

    Friend ReadOnly Property HasChangedCategories() As Boolean
        Get
            ' The sum of the three counts is non-zero only if at least one list holds an item,
            ' because counts are never negative.
            Return (Me._AddedCategories.Count + Me._EditedCategories.Count + Me._DeletedCategories.Count) <> 0
        End Get
    End Property

    Friend ReadOnly Property HasChangedCategoryGroups() As Boolean
        Get
            Return (Me._AddedCategoryGroups.Count + Me._EditedCategoryGroups.Count + Me._DeletedCategoryGroups.Count) <> 0
        End Get
    End Property

    ''' <summary>
    ''' Returns the live list object, so changes made by callers are visible to every other user of
    ''' this SyncLists.
    ''' </summary>
    Friend ReadOnly Property ImportFileCategories() As CategoryList
        Get
            Return Me._ImportFileCategories
        End Get
    End Property

    Friend ReadOnly Property ImportFileCategoryGroups() As CategoryList
        Get
            Return Me._ImportFileCategoryGroups
        End Get
    End Property

    Friend ReadOnly Property AddedCategories() As CategoryList
        Get
            Return Me._AddedCategories
        End Get

    End Property

    Friend ReadOnly Property EditedCategories() As CategoryList
        Get
            Return Me._EditedCategories
        End Get
    End Property

    Friend ReadOnly Property DeletedCategories() As CategoryList
        Get
            Return Me._DeletedCategories
        End Get
    End Property

    Friend ReadOnly Property AddedCategoryGroups() As CategoryList
        Get
            Return Me._AddedCategoryGroups
        End Get
    End Property

    Friend ReadOnly Property EditedCategoryGroups() As CategoryList
        Get
            Return Me._EditedCategoryGroups
        End Get
    End Property

    Friend ReadOnly Property DeletedCategoryGroups() As CategoryList
        Get
            Return Me._DeletedCategoryGroups
        End Get
    End Property

    Friend ReadOnly Property NewMasterlist() As CategoryList
        Get
            Return Me._NewMasterlist
        End Get
    End Property

    Friend ReadOnly Property NewGroups() As CategoryList
        Get
            Return Me._NewGroups
        End Get
    End Property

    ''' <summary>
    ''' Creates all ten lists. Any exception is logged and not rethrown, so the caller gets an
    ''' object even if construction stops partway.
    ''' </summary>
    Friend Sub New()
        Try

            Me._ImportFileCategories = New CategoryList()
            Me._ImportFileCategoryGroups = New CategoryList()
            ' Only the import-file group list has IsPrivate set explicitly here; every other list
            ' keeps the CategoryList default.
            Me._ImportFileCategoryGroups.IsPrivate = False
            Me._AddedCategories = New CategoryList()
            Me._EditedCategories = New CategoryList()
            Me._DeletedCategories = New CategoryList()
            Me._AddedCategoryGroups = New CategoryList()
            Me._EditedCategoryGroups = New CategoryList()
            Me._DeletedCategoryGroups = New CategoryList()
            Me._NewMasterlist = New CategoryList()
            Me._NewGroups = New CategoryList()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub

End Class
