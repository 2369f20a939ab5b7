' Holds one set of synchronization settings (direction, interval, private-category and user-color
' flags, and a last masterlist path) and saves them to and loads them from the [Sync] section of
' an INI file through the nested IniFile class. The property setters normalize out-of-range input,
' so every load path that goes through them ends up with a supported direction and interval. The
' ConfigType value decides whether IniFile also handles the masterlist path. Compare and Copy let
' callers detect changes between two instances and take over another instance's values.
Option Explicit On
Friend Class SyncConfig

    ''' <summary>
    ''' A new instance starts with direction None, interval Sync5m, private categories allowed and
    ''' user colors kept; WriteDefault saves exactly these values.
    ''' </summary>
    Private _SyncDirection As SyncWorker.SyncDirection = SyncWorker.SyncDirection.None
    Private _SyncAtInterval As SyncWorker.SyncInterval = SyncWorker.SyncInterval.Sync5m
    Private _AllowPrivateCategories As Boolean = True
    Private _ReplaceUserColors As Boolean = False
    ''' <summary>
    ''' Read and Write in IniFile use this value to decide whether LastMasterlistPath is included;
    ''' Compare and Copy leave it out.
    ''' </summary>
    Private _ConfigType As SyncWorker.SyncConfigType
    Private _LastMasterlistPath As String = ""

    ''' <summary>
    ''' Any exception during construction is logged rather than passed to the caller.
    ''' </summary>
    Friend Sub New(ByVal eConfigType As SyncWorker.SyncConfigType)
        Try
            Me._ConfigType = eConfigType
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub

    Friend Property ConfigType() As SyncWorker.SyncConfigType
        Get
            Return Me._ConfigType
        End Get
        Set(ByVal value As SyncWorker.SyncConfigType)
            Me._ConfigType = value
        End Set
    End Property

    Friend Property LastMasterlistPath() As String
        Get
            Return Me._LastMasterlistPath
        End Get
        Set(ByVal value As String)
            ' The path is stored lower-cased, so Compare's path check ignores case for any value
            ' set through this property.
            Me._LastMasterlistPath = value.ToLower
            PrideTor.Directory.QualifyPath(Me._LastMasterlistPath)
        End Set
    End Property
    Friend Property SyncDirection() As SyncWorker.SyncDirection
        Get
            Return Me._SyncDirection
        End Get
        Set(ByVal value As SyncWorker.SyncDirection)
            ' Only Both, Export and Import are kept as given; every other value, including
            ' undefined numbers, becomes None.
            Select Case value
                Case SyncWorker.SyncDirection.Both
                    Me._SyncDirection = value
                Case SyncWorker.SyncDirection.Export
                    Me._SyncDirection = value
                Case SyncWorker.SyncDirection.Import
                    Me._SyncDirection = value
                Case Else
                    Me._SyncDirection = SyncWorker.SyncDirection.None
            End Select
        End Set
    End Property

    Friend ReadOnly Property IntervalMs() As Integer
        Get
            ' The enum's integer value is multiplied by 1000, so a stored value of 300 would give
            ' 300000.
            Return 1000 * CInt(Me.SyncAtInterval)
        End Get
    End Property

    Friend Property SyncAtInterval() As SyncWorker.SyncInterval
        Get
            Return Me._SyncAtInterval
        End Get
        Set(ByVal value As SyncWorker.SyncInterval)
            ' Order matters: -1 is handled first as the real-time marker, then other negatives are
            ' made positive, then anything above 3600 is capped. For example, -7200 becomes 7200
            ' and is then capped to Sync60m.
            If value = CType(-1, SyncWorker.SyncInterval) Then
                value = SyncWorker.SyncInterval.SyncRealTime
            ElseIf value < 0 Then
                value = CType(System.Math.Abs(CInt(value)), SyncWorker.SyncInterval)
            End If
            If CInt(value) > 3600 Then
                value = SyncWorker.SyncInterval.Sync60m
            End If
            ' After clamping, a number that is not one of the listed members, such as 45, falls
            ' back to Sync5m.
            Select Case value
                Case SyncWorker.SyncInterval.SyncRealTime, SyncWorker.SyncInterval.Sync1m, SyncWorker.SyncInterval.Sync2m, SyncWorker.SyncInterval.Sync5m, SyncWorker.SyncInterval.Sync10m, SyncWorker.SyncInterval.Sync20m, SyncWorker.SyncInterval.Sync30m, SyncWorker.SyncInterval.Sync60m
                    Me._SyncAtInterval = value
                Case Else
                    Me._SyncAtInterval = SyncWorker.SyncInterval.Sync5m
            End Select

        End Set
    End Property

    Friend Property AllowPrivateCategories() As Boolean
        Get
            Return Me._AllowPrivateCategories
        End Get
        Set(ByVal value As Boolean)
            Me._AllowPrivateCategories = value
        End Set
    End Property

    Friend Property ReplaceUserColors() As Boolean
        Get
            Return Me._ReplaceUserColors
        End Get
        Set(ByVal value As Boolean)
            Me._ReplaceUserColors = value
        End Set
    End Property

    ''' <summary>
    ''' This currently reflects only ReplaceUserColors.
    ''' </summary>
    Friend ReadOnly Property ReplaceAnyUserData() As Boolean
        Get
            Return Me._ReplaceUserColors
        End Get
    End Property

    ''' <summary>
    ''' Returns False at the first setting that differs. ConfigType is never compared, and the path
    ''' is compared only when compLastMasterlistPath is True.
    ''' </summary>
    Friend Function Compare(ByVal WithThis As SyncConfig, ByVal compLastMasterlistPath As Boolean) As Boolean
        If Me.SyncDirection <> WithThis.SyncDirection Then
            Return False
        End If
        If Me.SyncAtInterval <> WithThis.SyncAtInterval Then
            Return False
        End If
        If Me.AllowPrivateCategories <> WithThis.AllowPrivateCategories Then
            Return False
        End If
        If Me.ReplaceUserColors <> WithThis.ReplaceUserColors Then
            Return False
        End If
        If compLastMasterlistPath AndAlso Me.LastMasterlistPath <> WithThis.LastMasterlistPath Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' ConfigType is not copied, so the target keeps its own type and therefore its own INI
    ''' handling of the path.
    ''' </summary>
    Friend Sub Copy(ByVal FromThis As SyncConfig)
        Me._SyncDirection = FromThis.SyncDirection
        ' This goes through the property setter, so the interval is normalized again, unlike the
        ' other fields, which are assigned directly.
        Me.SyncAtInterval = FromThis.SyncAtInterval
        Me._AllowPrivateCategories = FromThis.AllowPrivateCategories
        Me._ReplaceUserColors = FromThis.ReplaceUserColors
        Me._LastMasterlistPath = FromThis.LastMasterlistPath
    End Sub

    ''' <summary>
    ''' Produces one "Name: value" line per setting; ConfigType and LastMasterlistPath are not
    ''' included.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim strs As String
        strs = "AllowPrivateCategories: {0}" & ControlChars.NewLine
        strs &= "ReplaceUserColors: {1}" & ControlChars.NewLine
        strs &= "SyncAtInterval: {2}" & ControlChars.NewLine
        strs &= "SyncDirection: {3}" & ControlChars.NewLine
        Return String.Format(strs, PrideTor.Convert.Abs(Me.AllowPrivateCategories), _
            PrideTor.Convert.Abs(Me.ReplaceUserColors), _
            Me.SyncAtInterval, _
            Me.SyncDirection)
    End Function

    ''' <summary>
    ''' Maps a SyncConfig to the [Sync] section of an INI file and back. Each call opens its own
    ''' PrideTorTask.IniFile.
    ''' </summary>
    Friend Class IniFile
        Friend Function Read(ByVal FileName As String, ByVal Sc As SyncConfig, _
            ByVal ConfigType As SyncWorker.SyncConfigType) As Boolean

            Dim oINI As New PrideTorTask.IniFile(3, 1000, 3000)
            Dim sCat As String = ""
            Dim varDirection As Object
            Dim testDirection As Object

            ' If the file is missing, the method returns False and leaves Sc unchanged, before Sc
            ' is even checked.
            If PrideTor.File.Exists(FileName) = False Then
                Return False
            End If
            oINI.Read(FileName)
            If Sc Is Nothing Then
                Throw New NullReferenceException()
            End If
            sCat = "[Sync]"
            varDirection = PrideTor.Convert.StringToInteger(oINI("SyncDirection", sCat))
            testDirection = varDirection
            ' Only Import, Export, Both or None are accepted from the file. Any other number is
            ' stored as None.
            If testDirection <> SyncWorker.SyncDirection.Import AndAlso _
                    testDirection <> SyncWorker.SyncDirection.Export AndAlso _
                    testDirection <> SyncWorker.SyncDirection.Both AndAlso _
                    testDirection <> SyncWorker.SyncDirection.None Then
                Sc.SyncDirection = SyncWorker.SyncDirection.None
            Else
                Sc.SyncDirection = CType(CInt(varDirection), SyncWorker.SyncDirection)
            End If
            ' Assigning through the property applies the interval normalization, so an empty or
            ' bad entry still ends up as a supported interval.
            Sc.SyncAtInterval = CType(PrideTor.Convert.StringToInteger(oINI("SyncAtInterval", sCat)), SyncWorker.SyncInterval)
            Sc.AllowPrivateCategories = PrideTor.Convert.StringToBool(oINI("AllowPrivateCategories", sCat))
            Sc.ReplaceUserColors = PrideTor.Convert.StringToBool(oINI("ReplaceUserColors", sCat))
            ' ConfigType comes from the caller, not from the file, and it decides whether the path
            ' key is read next.
            Sc.ConfigType = ConfigType
            If ConfigType = SyncWorker.SyncConfigType.SyncConfigLastConfig Then
                Sc.LastMasterlistPath = oINI("LastMasterlistPath", sCat)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Writes every setting as an integer string; the path is written only for the
        ''' SyncConfigLastConfig type.
        ''' </summary>
        Friend Sub Write(ByVal FileName As String, ByVal SC As SyncConfig)
            Dim O As PrideTorTask.IniFile
            Dim S As String
            If SC Is Nothing Then
                Throw New NullReferenceException()
            End If

            O = New PrideTorTask.IniFile(3, 1000, 3000)
            ' The existing file is loaded first, so the write starts from its current content
            ' rather than from an empty file.
            O.Read(FileName)

            S = "[Sync]"
            O("SyncDirection", S) = CStr(CType(SC.SyncDirection, Integer))
            O("SyncAtInterval", S) = CStr(CType(SC.SyncAtInterval, Integer))
            ' Booleans are written through PrideTor.Misc.Abs, which Read turns back into a Boolean
            ' with StringToBool.
            O("AllowPrivateCategories", S) = CStr(PrideTor.Misc.Abs(SC.AllowPrivateCategories))
            O("ReplaceUserColors", S) = CStr(PrideTor.Misc.Abs(SC.ReplaceUserColors))
            If SC.ConfigType = SyncWorker.SyncConfigType.SyncConfigLastConfig Then
                O("LastMasterlistPath", S) = SC.LastMasterlistPath
            End If
            O.Write()
        End Sub

        ''' <summary>
        ''' Writes a freshly constructed instance, so the file receives the field defaults.
        ''' </summary>
        Friend Sub WriteDefault(ByVal FileName As String)
            Dim sc As SyncConfig
            sc = New SyncConfig(SyncWorker.SyncConfigType.AllLists)
            Me.Write(FileName, sc)
        End Sub

    End Class
End Class
