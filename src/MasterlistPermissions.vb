''' <summary>
''' Holds the add, delete, rename and recolour rights for private and public categories, each set in
''' its own MasterlistPermission, plus whether public groups may be edited. The constructor derives
''' these from the user's sync configuration and licence. Callers then read the All* properties,
''' true only when both sets allow an action, or the Any* properties, true when either does.
''' DisallowAll and DisallowAllExceptAdd forward to both sets.
''' </summary>
Friend Class MasterlistPermissions
    ''' <summary>
    ''' Starts at None; nothing in this class reads or changes it.
    ''' </summary>
    Friend SelectedCategoryTypes As MasterlistPermissions.CategoryType = CategoryType.None
    ''' <summary>
    ''' Both sets start with every action allowed through MasterlistPermission's field initialisers,
    ''' so any flag the constructor does not assign stays allowed.
    ''' </summary>
    Private _PrivateCats As New MasterlistPermission
    Private _PublicCats As New MasterlistPermission
    Private _CanEditPublicGroups As Boolean

    Friend ReadOnly Property PrivateCats() As MasterlistPermission
        Get
            Return _PrivateCats
        End Get
    End Property
    Friend ReadOnly Property PublicCats() As MasterlistPermission
        Get
            Return _PublicCats
        End Get
    End Property
    Friend ReadOnly Property CanEditPublicGroups() As Boolean
        Get
            Return _CanEditPublicGroups
        End Get
    End Property

    Friend ReadOnly Property AllDelAllowed() As Boolean
        Get
            Return PrivateCats.DelAllowed And PublicCats.DelAllowed
        End Get
    End Property
    Friend ReadOnly Property AllAddAllowed() As Boolean
        Get
            Return PrivateCats.AddAllowed And PublicCats.AddAllowed
        End Get
    End Property
    Friend ReadOnly Property AllEditColorAllowed() As Boolean
        Get
            Return PrivateCats.EditColorAllowed And PublicCats.EditColorAllowed
        End Get
    End Property

    Friend ReadOnly Property AnyAddAllowed() As Boolean
        Get
            Return PrivateCats.AddAllowed Or PublicCats.AddAllowed
        End Get
    End Property
    Friend ReadOnly Property AnyEditAllowed() As Boolean
        Get
            Return PrivateCats.AnyEditAllowed Or PublicCats.AnyEditAllowed
        End Get
    End Property
    Friend ReadOnly Property AnyEditColorAllowed() As Boolean
        Get
            Return PrivateCats.EditColorAllowed Or PublicCats.EditColorAllowed
        End Get
    End Property
    Friend ReadOnly Property AnyEditNameAllowed() As Boolean
        Get
            Return PrivateCats.EditNameAllowed Or PublicCats.EditNameAllowed
        End Get
    End Property
    Friend ReadOnly Property AnyDelAllowed() As Boolean
        Get
            Return PrivateCats.DelAllowed Or PublicCats.DelAllowed
        End Get
    End Property

    ''' <summary>
    ''' Equal only when CanEditPublicGroups and AnyAddAllowed match; the other flags are not
    ''' compared, so permissions differing only in delete or edit rights count as equal. Nothing, or
    ''' any exception, gives False.
    ''' </summary>
    Friend Function Compare(ByVal WithThis As MasterlistPermissions) As Boolean
        Try
            If WithThis IsNot Nothing Then
                If Not Me.CanEditPublicGroups = WithThis.CanEditPublicGroups Then Return False
                If Not Me.AnyAddAllowed = WithThis.AnyAddAllowed Then Return False
                Return True
            Else : Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    Friend Sub DisallowAll()
        _PrivateCats.DisallowAll()
        _PublicCats.DisallowAll()
    End Sub
    ''' <summary>
    ''' AddAllowed keeps its current value in both sets rather than being forced back to True.
    ''' </summary>
    Friend Sub DisallowAllExceptAdd()
        _PrivateCats.DisallowAllExceptAdd()
        _PublicCats.DisallowAllExceptAdd()
    End Sub

    ''' <summary>
    ''' Builds permissions from the user's sync configuration. With feature Ent5 licensed, public
    ''' categories depend on sync direction. Import allows only colour changes, and only when
    ''' server colours do not replace the user's. Export and Both keep every public flag
    ''' allowed, and only Export lets public groups be edited. Private categories follow
    ''' AllowPrivateCategories for all four actions.
    ''' </summary>
    Friend Sub New()
        ' Any failure reading settings is logged, and the object keeps the flags set before the
        ' failure, at worst the all-allowed defaults with CanEditPublicGroups False.
        Try
            Dim Settings As Settings = ThisApp.Settings
            Dim dat As SyncHelper.Data = Settings.SyncData
            Dim srvdat As SyncHelper.Data.Server = dat.ServerData
            Dim config As SyncConfig = srvdat.ConfigUser

            If PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False) Then
                Dim allowPrivCats As Boolean = config.AllowPrivateCategories
                ' A direction outside these three cases leaves the public flags allowed and
                ' CanEditPublicGroups False.
                Select Case config.SyncDirection
                    Case SyncWorker.SyncDirection.Import
                        With Me.PublicCats
                            .AddAllowed = False
                            .DelAllowed = False
                            .EditColorAllowed = Not config.ReplaceUserColors
                            .EditNameAllowed = False
                        End With
                        Me._CanEditPublicGroups = False
                    Case SyncWorker.SyncDirection.Export
                        Me._CanEditPublicGroups = True
                    Case SyncWorker.SyncDirection.Both
                        Me._CanEditPublicGroups = False
                End Select
                With Me.PrivateCats
                    .AddAllowed = allowPrivCats
                    .DelAllowed = allowPrivCats
                    .EditColorAllowed = allowPrivCats
                    .EditNameAllowed = allowPrivCats
                End With
            Else
                ' Without feature Ent5, public categories stay fully allowed and public groups
                ' editable, while every private action is disallowed.
                Me._CanEditPublicGroups = True
                Me.PrivateCats.DisallowAll()
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' PrivateOnly and PublicOnly are single bits and Mixed combines them into 3.
    ''' </summary>
    Friend Enum CategoryType
        None = 0
        PrivateOnly = 1
        PublicOnly = 2
        Mixed = (PrivateOnly Or PublicOnly)
        DefaultType = 6
    End Enum
End Class
''' <summary>
''' One set of category rights. Each flag starts True, and AnyEditAllowed is True when either
''' renaming or recolouring is allowed.
''' </summary>
Friend Class MasterlistPermission
    Friend AddAllowed As Boolean = True
    Friend EditNameAllowed As Boolean = True
    Friend EditColorAllowed As Boolean = True
    Friend DelAllowed As Boolean = True

    Friend ReadOnly Property AnyEditAllowed() As Boolean
        Get
            Return EditNameAllowed Or EditColorAllowed
        End Get
    End Property

    Friend Sub DisallowAll()
        AddAllowed = False
        EditNameAllowed = False
        EditColorAllowed = False
        DelAllowed = False
    End Sub
    Friend Sub DisallowAllExceptAdd()
        EditNameAllowed = False
        EditColorAllowed = False
        DelAllowed = False
    End Sub
End Class
