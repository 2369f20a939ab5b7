' Keeps this client's category master list and public category groups in step with a shared server
' folder, driven by a timer that ticks every two seconds. Each tick first collects the results of
' background work (logon, server settings read, sync worker). When a sync is due, it compares the
' current lists with the stored baseline, writes the changes to a local export file and hands the
' sync data to the worker. It then applies the newest downloaded import file to the local
' categories and groups. The baseline lists must be refreshed after every export or import, or the
' next comparison reports the same changes again. The nested Data class holds paths and server
' configuration, which Data.Reader loads on a pool thread; its results reach the timer only
' through shared fields that are taken and cleared once.
Imports System.Xml
Imports System.Threading
Friend Class SyncHelper
  Implements IDisposable

  ''' <summary>
  ''' Created in SyncStart and disposed in SyncStop; while it is Nothing no ticks reach
  ''' _Timer_Elapsed, and SyncHalt and SyncContinue only touch its SkipTimer flag when it exists.
  ''' </summary>
  Private WithEvents _Timer As PrideTorTask.Timer
  Private _Settings As Settings
  ''' <summary>
  ''' The same Data object the settings hold, not a copy; switchDb and settings reads change its
  ''' contents in place, so this reference stays current.
  ''' </summary>
  Private _SyncData As SyncHelper.Data
  ''' <summary>
  ''' Taken once from _SyncData.ConfigOld; Data.CopyFrom copies into that object instead of
  ''' replacing it, so both stay one instance. It holds the configuration last acknowledged and is
  ''' compared with the live ConfigUser to detect direction, interval and list path changes.
  ''' </summary>
  Private _ConfigOld As SyncConfig
  Private _Categories As Categories
  Private _PrivateGroups As CategoryGroups
  Private _PublicGroups As CategoryGroups
  ''' <summary>
  ''' Baseline: the categories as of the last export, import or idle sync round. CheckForChanges
  ''' reports the difference between _CurrentCategoryList and this list, and UpdateLastCategoryList
  ''' copies the current items into it.
  ''' </summary>
  Private _LastCategoryList As CategoryList
  Private _CurrentCategoryList As CategoryList
  ''' <summary>
  ''' Baseline for the public groups, set by setLastGroups and refreshed by UpdateLastGroups;
  ''' _CurrentGroups is compared against it the same way.
  ''' </summary>
  Private _LastGroups As CategoryList
  Private _CurrentGroups As CategoryList
  ''' <summary>
  ''' Permissions seen on an earlier tick; getSettings compares a fresh MasterlistPermissions with
  ''' it and forwards only a difference.
  ''' </summary>
  Private _OldPermissions As MasterlistPermissions
  Private _NewPermissions As MasterlistPermissions
  Private _Random As New Random
  ''' <summary>
  ''' True once a server settings read has been taken; together with _resetSyncConfigChangeStatus it
  ''' gates ResetSyncConfigChangeStatus, so _ConfigOld is replaced only after both a settings read
  ''' and a finished worker round.
  ''' </summary>
  Private _didGetSettings As Boolean
  Private _resetSyncConfigChangeStatus As Boolean

  ''' <summary>
  ''' Set by SyncStart so the first tick after logon starts a sync without waiting for the interval;
  ''' cleared once that sync is launched, or by SyncStop.
  ''' </summary>
  Private _Startup As Boolean
  ''' <summary>
  ''' Guards _Timer_Elapsed against overlapping ticks: a tick that arrives while one is still
  ''' running returns at once.
  ''' </summary>
  Private _Busy As Boolean

  ''' <summary>
  ''' Seconds per timer tick. Tick counters are multiplied by it to compare with intervals in
  ''' seconds; 30 sync ticks equal 60 seconds.
  ''' </summary>
  Private Const _TimerInterval As Integer = 2
  Private _SyncTicks As Integer
  Private _SettingsTicks As Integer
  Private _LogonTicks As Integer
  ''' <summary>
  ''' Seconds until the next periodic logon, chosen at random by isNextLogonInterval; 0 forces a
  ''' logon on the next check.
  ''' </summary>
  Private _LogonInterval As Integer

  ''' <summary>
  ''' Changed through CurrentSyncState so SyncStateChange fires; SyncStop writes the field directly
  ''' and raises the event only on request.
  ''' </summary>
  Private _CurrentSyncState As SyncWorker.SyncState = SyncWorker.SyncState.Off

  Friend Event DataChange()

  Friend Event SyncStateChange(ByVal state As SyncWorker.SyncState)

  Private Const MAX_ERRORS As Integer = 5
  ''' <summary>
  ''' Increased by each failed import file and reset by SyncStart or when the user declines to turn
  ''' sync off. Once above MAX_ERRORS, an import failure stops the sync, TurnedOffDueError becomes
  ''' True and any other error prompts the user.
  ''' </summary>
  Private _ErrorsCounter As Integer

#Region " XML-Tags, -Attributes "
  Private Const ROOT_NAME As String = "root"

  Private Const ROOT_CATEGORIES As String = "categories"
  Private Const NODE_NAME As String = "category"

  Private Const KEY_NAME As String = "name"
  Private Const KEY_DESCRIPTION As String = "description"
  Private Const KEY_COLOR As String = "color"
  Private Const KEY_ACTION As String = "cmaction"
  Private Const KEY_PRIVATE As String = "private"

  Private Const ROOT_CATEGORYGROUPS As String = "groups"
  Private Const NODE_GROUP As String = "group"
  ''' <summary>
  ''' cmaction values written into export files for added, edited and deleted entries.
  ''' </summary>
  Private Const ActionAdd As String = "add"
  Private Const ActionEdit As String = "edit"
  Private Const ActionDeleted As String = "del"

#End Region

#Region " IDisposable "

    Protected disposed As Boolean = False
    ''' <summary>
    ''' Runs once: on explicit disposal it saves the current categories as the next baseline file
    ''' and stops the timer without raising SyncStateChange. Failures are logged, and the object is
    ''' marked disposed even then.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            ' Add code here to release the unmanaged resource.
            ' Release the managed resources you added in
            ' this derived class here.
            Try
                If (disposing) Then
                    Me.SaveLastCategories()
                    Me.SyncStop(False)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End If
        Me.disposed = True

    End Sub

    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Me.Dispose(True)
        ' Take yourself off of the Finalization queue to prevent double dispose
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Ctor"
  ''' <summary>
  ''' Takes the settings and their sync data from ThisApp.Settings and the category and group
  ''' collections from the given application object; the comparison lists stay Nothing until Init
  ''' and setLastGroups are called.
  ''' </summary>
  Friend Sub New(ByVal MyApp As Application)
    Me._Settings = ThisApp.Settings
    Me._SyncData = Me._Settings.SyncData
    Me._ConfigOld = Me._SyncData.ConfigOld
    Me._Categories = MyApp.Categories
    Me._PrivateGroups = MyApp.PrivateGroups
    Me._PublicGroups = MyApp.PublicGroups
  End Sub
#End Region

#Region " Properties "
  Friend Property CurrentSyncState() As SyncWorker.SyncState
    Get
      Return Me._CurrentSyncState
    End Get
    Private Set(ByVal value As SyncWorker.SyncState)
      Dim changed As Boolean
      Try
        changed = (Me._CurrentSyncState <> value)
        Me._CurrentSyncState = value
        If changed Then
          RaiseEvent SyncStateChange(value)
        End If
      Catch ex As Exception

      End Try
    End Set
  End Property

  ''' <summary>
  ''' True only after errors stopped the sync: state Off with more than MAX_ERRORS errors counted,
  ''' for example 6 failed imports. SyncStart resets the counter when it starts the timer.
  ''' </summary>
  Friend ReadOnly Property TurnedOffDueError() As Boolean
    Get
      Return (Me.CurrentSyncState = SyncWorker.SyncState.Off AndAlso Me._ErrorsCounter > MAX_ERRORS)
    End Get
  End Property
#End Region

#Region " Internals "

  ''' <summary>
  ''' Sets both comparison lists before the first tick. LoadLastCategories returns Nothing only when
  ''' the saved file exists but cannot be parsed, and then List serves as baseline. A missing file
  ''' gives an empty baseline, so every current public category is later reported as added. The
  ''' current list is a copy of List, or is loaded from the master list when List is Nothing.
  ''' </summary>
  Friend Sub Init(ByVal List As CategoryList)
    Me._LastCategoryList = Me.LoadLastCategories
    If Me._LastCategoryList Is Nothing Then
      Me._LastCategoryList = List
    End If
    If Not List Is Nothing Then
      Me._CurrentCategoryList = New CategoryList
      Me._CurrentCategoryList.CopyFrom(List)
    Else
      Me._CurrentCategoryList = Me.GetCurrentCategories
    End If
  End Sub

  ''' <summary>
  ''' Restarts the sync: any running timer is stopped first, and nothing more happens unless the
  ''' license feature is allowed. Tick and error counters restart at zero, the state becomes IsOn
  ''' when the direction is None (no export or import takes place) and Waiting otherwise, and the
  ''' first tick runs with _Startup set.
  ''' </summary>
  Friend Sub SyncStart()
    Me.SyncStop(False)

    If PrideTorLicense.License.IsFeatureAllowed( _
      PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False _
    ) Then
      Me._Startup = True

      Me.resetCounter()

      With Me._SyncData.ServerData
        With .ConfigUser
          If .SyncDirection = SyncWorker.SyncDirection.None Then
            Me.CurrentSyncState = SyncWorker.SyncState.IsOn
          Else
            Me.CurrentSyncState = SyncWorker.SyncState.Waiting
          End If
        End With
      End With
      '
      Me._Timer = New PrideTorTask.Timer
      Me._Timer.Start(_TimerInterval * 1000, True, False)

    End If
  End Sub

  ''' <summary>
  ''' Can be called repeatedly, because the timer is disposed only when present. The state goes to
  ''' Off without the property setter, so listeners hear of it only when doRaiseEvent is True;
  ''' SyncStart and Dispose pass False.
  ''' </summary>
  Friend Sub SyncStop(ByVal doRaiseEvent As Boolean)
    Try
      Me._Startup = False
      '
      If Not (Me._Timer Is Nothing) Then
        Me._Timer.Dispose()
        Me._Timer = Nothing
      End If
      Me._CurrentSyncState = SyncWorker.SyncState.Off
      '
      If doRaiseEvent Then
        RaiseEvent SyncStateChange(SyncWorker.SyncState.Off)
      End If
    Catch ex As Exception
      PrideTor.Log.WriteMsg(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Pauses only an active sync (IsOn, Waiting or Running); in any other state, such as Off or
  ''' already Halted, nothing changes. The timer object is kept so SyncContinue can resume it.
  ''' </summary>
  Friend Sub SyncHalt()
    Select Case Me.CurrentSyncState
      Case Is = SyncWorker.SyncState.IsOn, SyncWorker.SyncState.Waiting, SyncWorker.SyncState.Running
        If Not Me._Timer Is Nothing Then
          Me._Timer.SkipTimer = True
        End If
        Me.CurrentSyncState = SyncWorker.SyncState.Halted
      Case Else

    End Select
  End Sub

  ''' <summary>
  ''' Resumes only from Halted, restoring IsOn or Waiting by sync direction as SyncStart does, then
  ''' lets timer ticks through again.
  ''' </summary>
  Friend Sub SyncContinue()
    If Me.CurrentSyncState = SyncWorker.SyncState.Halted Then
      With Me._SyncData.ServerData
        With .ConfigUser
          If .SyncDirection = SyncWorker.SyncDirection.None Then
            Me.CurrentSyncState = SyncWorker.SyncState.IsOn
          Else
            Me.CurrentSyncState = SyncWorker.SyncState.Waiting
          End If
        End With
      End With
      '
      If Not Me._Timer Is Nothing Then
        Me._Timer.SkipTimer = False
      End If
    End If
  End Sub

  ''' <summary>
  ''' Points the sync data at another root folder. Refused with InvalidWhileSyncException while
  ''' Waiting or Running. The server settings are first read into a copy; if that read throws, the
  ''' live data keeps its old root and contents. Only then are root and contents copied into the
  ''' live object and the settings written.
  ''' </summary>
  Friend Sub switchDb(ByVal Settings As Settings, ByVal NewRootFolder As String, ByVal createIfDoesntExist As Boolean)
    Dim SyncData As SyncHelper.Data
    Dim tempData As SyncHelper.Data

    Select Case Me._CurrentSyncState
      Case SyncWorker.SyncState.Waiting, SyncWorker.SyncState.Running
        Throw New SyncWorker.Exceptions.InvalidWhileSyncException(Nothing)

      Case Else
        SyncData = Settings.SyncData
        tempData = SyncData.Copy
        ' Setting Rootfolder derives the lists, catalog and user paths that ReadSynchron needs.
        tempData.Rootfolder = NewRootFolder
        tempData.ReadSynchron(createIfDoesntExist)
        SyncData.Rootfolder = NewRootFolder
        SyncData.CopyFrom(tempData)
        Settings.Write(False, True, False)

    End Select
  End Sub

#End Region

#Region " Xml-Functions "
  ''' <summary>
  ''' Appends one group node per source item under Root with the given cmaction, and adds every item
  ''' to ExportList so the import in the same round treats exported groups as skipped. Deleted
  ''' groups are written without members; others get a categories child listing member names.
  ''' </summary>
  Private Sub addGroupsToExportDocument( _
      ByVal SourceList As CategoryList, _
      ByVal ExportList As CategoryList, _
      ByVal Doc As XmlDocument, _
      ByVal Root As XmlNode, _
      ByVal Action As String, _
      ByVal isDeletedItemList As Boolean _
    )
    Dim old As CategoryListItem
    Dim oldList As CategoryList
    Dim elem As XmlElement
    Dim Childs As XmlNode
    Dim k As Integer
    For k = 1 To SourceList.Count
      old = SourceList(k)
      elem = Me.CreateGroupNode(Doc, old, Action)
      Root.AppendChild(elem)
      If Not isDeletedItemList Then
        Childs = Doc.CreateElement(ROOT_CATEGORIES)
        elem.AppendChild(Childs)
        '
        oldList = old.CategoryList
        '
        Dim i As Integer
        For i = 1 To oldList.Count
          elem = Me.CreateGroupMemberNode(Doc, oldList(i))
          Childs.AppendChild(elem)
        Next i
      End If
      '
      ExportList.Append(old)
    Next k
  End Sub

  ''' <summary>
  ''' Appends category nodes with the given cmaction and records each written item in ExportList.
  ''' With PublicOnly, private items are left out of both; deleted categories are passed with
  ''' PublicOnly False, so a category that turned private still gets a del entry.
  ''' </summary>
  Private Sub addCategoriesToExportDocument( _
      ByVal SourceList As CategoryList, _
      ByVal ExportList As CategoryList, _
      ByVal Doc As XmlDocument, _
      ByVal Root As XmlNode, _
      ByVal Action As String, _
      ByVal PublicOnly As Boolean _
    )
    Dim old As CategoryListItem
    Dim elem As XmlElement
    Dim append As Boolean
    '
    Dim i As Integer
    For i = 1 To SourceList.Count
      old = SourceList(i)
      ' Reduces to PublicOnly AndAlso old.IsPrivate: an item is skipped only when public-only
      ' output is asked for and the item is private.
      If PublicOnly AndAlso (Not PublicOnly OrElse old.IsPrivate) Then
        append = False
      Else
        append = True
      End If
      If append Then
        elem = Me.CreateCategoryNode(Doc, old, Action)
        Root.AppendChild(elem)
        ExportList.Append(old)
      End If
    Next i
  End Sub

  ''' <summary>
  ''' Export form of a category: cmaction, name and color, the color written as CStr of its numeric
  ''' value.
  ''' </summary>
  Private Function CreateCategoryNode( _
      ByVal Doc As XmlDocument, _
      ByVal Item As CategoryListItem, _
      ByVal Action As String _
    ) As XmlElement

    ' <category cmaction="[add|edit|del]" name="NAME" color="COLOR">Tag</category>

    Dim XmlElem As XmlElement

    XmlElem = Doc.CreateElement(NODE_NAME)
    XmlElem.SetAttribute(KEY_ACTION, Action)
    XmlElem.SetAttribute(KEY_NAME, Item.Name)
    XmlElem.SetAttribute(KEY_COLOR, CStr(Item.Color))

    Return XmlElem

  End Function

  ''' <summary>
  ''' Form used in the last-categories file: no cmaction, but with the private flag so the baseline
  ''' remembers which categories were private.
  ''' </summary>
  Private Function CreateCategoryNodeForLastCategories( _
      ByVal Doc As XmlDocument, _
      ByVal Item As CategoryListItem _
    ) As XmlElement

    ' <category name="Category" color="0" private="false" />

    Dim XmlElem As XmlElement

    XmlElem = Doc.CreateElement(NODE_NAME)
    XmlElem.SetAttribute(KEY_NAME, Item.Name)
    XmlElem.SetAttribute(KEY_COLOR, CStr(Item.Color))
    XmlElem.SetAttribute(KEY_PRIVATE, CStr(PrideTor.Convert.Abs(Item.IsPrivate)))

    Return XmlElem

  End Function

  ''' <summary>
  ''' Fills a group with a list item for every category in the collection; LoadLocalCategoryGroups
  ''' uses it to build the default private group when the file lacks it.
  ''' </summary>
  Private Sub createDefaultCategoryGroup( _
      ByVal Cg As CategoryGroup _
    )
    Dim cat As Category
    Dim i As Integer
    Dim cot As CategoryListItem
    With Cg.CategoryList
      For i = 1 To Me._Categories.Count(True)
        cat = Me._Categories.Item(i, True)
        cot = cat.GetCategoryListItem
        .Append(cot)
      Next i
    End With
  End Sub

  ''' <summary>
  ''' Group node with a name only; cmaction is added just when Action is non-empty, so locally saved
  ''' groups carry no action.
  ''' </summary>
  Private Function CreateGroupNode( _
      ByVal Doc As XmlDocument, _
      ByVal Item As CategoryListItem, _
      Optional ByVal Action As String = "" _
    ) As XmlElement

    Dim XmlElem As XmlElement

    XmlElem = Doc.CreateElement(NODE_GROUP)
    If Action.Length > 0 Then
      XmlElem.SetAttribute(KEY_ACTION, Action)
    End If
    XmlElem.SetAttribute(KEY_NAME, Item.Name)

    Return XmlElem

  End Function

  ''' <summary>
  ''' Member entry inside a group: only the name is stored, and colors are taken from the local
  ''' categories when read back.
  ''' </summary>
  Private Function CreateGroupMemberNode( _
      ByVal Doc As XmlDocument, _
      ByVal Item As CategoryListItem _
    ) As XmlElement

    ' <category cmaction="[add|edit|del]" name="NAME">Tag</category>

    Dim XmlElem As XmlElement

    XmlElem = Doc.CreateElement(NODE_NAME)
    XmlElem.SetAttribute(KEY_NAME, Item.Name)

    Return XmlElem

  End Function

  ''' <summary>
  ''' Writes one group into a local groups file, leaving out a group marked Deleted and any member
  ''' marked Deleted, so pending deletions are not saved.
  ''' </summary>
  Private Sub createLocalCategoryGroupsDocument( _
    ByVal Doc As XmlDocument, _
    ByVal Root As XmlNode, _
    ByVal Item As CategoryListItem _
  )
    Dim list As CategoryList
    Dim child As CategoryListItem

    If Item.Status <> CategoryListItem.CategoryStatusEnum.Deleted Then
      Dim CatGroup As XmlElement
      Dim CatGroupList As XmlNode
      CatGroup = Me.CreateGroupNode(Doc, Item)
      Root.AppendChild(CatGroup)
      '
      CatGroupList = CatGroup.AppendChild(Doc.CreateElement(ROOT_CATEGORIES))
      list = Item.CategoryList
      Dim i As Integer
      For i = 1 To list.Count
        child = list(i)
        If child.Status <> CategoryListItem.CategoryStatusEnum.Deleted Then
          CatGroupList.AppendChild(Me.CreateGroupMemberNode(Doc, child))
        End If
      Next i
    End If

  End Sub

  ''' <summary>
  ''' Builds an empty document with an XML declaration and a single root element, handing that
  ''' element back through RootNode so callers can append to it.
  ''' </summary>
  Private Function CreateXmlDocument( _
      ByVal RootName As String, _
      Optional ByRef RootNode As XmlNode = Nothing _
    ) As XmlDocument

    Dim XmlDoc As XmlDocument = New XmlDocument()

    XmlDoc.AppendChild(XmlDoc.CreateXmlDeclaration("1.0", "unicode", Nothing))

    RootNode = XmlDoc.CreateElement(RootName)
    XmlDoc.AppendChild(RootNode)

    Return XmlDoc

  End Function

  ''' <summary>
  ''' Finds the first child whose lowercased name equals NodesName, so NodesName must itself be
  ''' lowercase to match, as all root constants here are. Returns Nothing when Childs is Nothing or
  ''' nothing matches.
  ''' </summary>
  Private Function GetRootNode( _
      ByVal Childs As XmlNodeList, _
      ByVal NodesName As String _
    ) As XmlNode

    Dim Node As XmlNode = Nothing
    Dim i As Integer

    If Not Childs Is Nothing Then
      For i = 0 To Childs.Count - 1
        Node = Childs.Item(i)
        If Node.Name.ToLower = NodesName Then
          Return Node
        End If
      Next i
    End If

    Return Nothing

  End Function

  ''' <summary>
  ''' Returns the attribute value, or an empty string when the element is Nothing or lacks the
  ''' attribute, so readers never get Nothing.
  ''' </summary>
  Private Function getXmlAttribute(ByVal e As XmlElement, ByVal name As String) As String
    Dim r As String = ""
    If Not e Is Nothing Then
      Dim a As XmlAttribute
      Dim ac As XmlAttributeCollection
      ac = e.Attributes
      a = ac.GetNamedItem(name)
      If Not a Is Nothing Then
        r = a.Value
      End If
    End If
    Return r
  End Function

  ''' <summary>
  ''' Reads group elements from an import file into ImportFileCategoryGroups. Only the first child
  ''' of each group is read as its member list; each member takes its color from the local category
  ''' of that name and keeps the default color when there is none.
  ''' </summary>
  Private Function XmlToCategoryGroups( _
      ByVal Childs As XmlNodeList _
    ) As SyncLists

    Dim SC As SyncLists
    Dim SCL As CategoryList
    Dim SCI As CategoryListItem

    Dim lgchilds As XmlNodeList
    Dim agchilds As XmlNodeList
    Dim lgElem As XmlElement
    Dim agElem As XmlElement

    Dim lgchild As CategoryListItem
    Dim lglist As CategoryList
    Dim cat As Category

    Dim i As Integer
    Dim j As Integer

    SC = New SyncLists
    SCL = SC.ImportFileCategoryGroups
    '
    For i = 0 To Childs.Count - 1
      lgElem = Childs(i)
      SCI = New CategoryListItem
      SCI.Name = Me.getXmlAttribute(lgElem, KEY_NAME)
      SCL.Append(SCI)
      '
      lgchilds = lgElem.ChildNodes
      If lgchilds.Count > 0 Then
        lglist = SCI.CategoryList
        '
        agElem = lgchilds(0)
        agchilds = agElem.ChildNodes
        If agchilds.Count > 0 Then
          For j = 0 To agchilds.Count - 1
            agElem = agchilds(j)
            lgchild = New CategoryListItem
            lgchild.Name = Me.getXmlAttribute(agElem, KEY_NAME)
            '
            cat = Me._Categories.Item(lgchild.Name, True)
            If Not cat Is Nothing Then
              lgchild.Color = cat.Color
            End If

            lglist.Append(lgchild)
          Next j
        End If
      End If
    Next i

    Return SC

  End Function

  ''' <summary>
  ''' Reads category elements into ImportFileCategories. Import files never mark a category private;
  ''' the local last-categories file (IsImportFile False) carries the private flag. Colors go
  ''' through StringToInteger.
  ''' </summary>
  Private Function XmlToCategoryList( _
      ByVal Childs As XmlNodeList, _
      ByVal IsImportFile As Boolean _
    ) As SyncLists

    Dim SC As SyncLists
    Dim SCL As CategoryList
    Dim SCI As CategoryListItem

    Dim XmlElem As XmlElement
    Dim i As Integer

    SC = New SyncLists
    SCL = SC.ImportFileCategories
    '
    For i = 0 To Childs.Count - 1
      XmlElem = Childs(i)
      SCI = New CategoryListItem
      SCI.Name = Me.getXmlAttribute(XmlElem, KEY_NAME)
      If IsImportFile Then
        SCI.IsPrivate = False
      Else
        SCI.IsPrivate = PrideTor.Convert.StringToBool(Me.getXmlAttribute(XmlElem, KEY_PRIVATE))
      End If
      SCI.Color = PrideTor.Convert.StringToInteger(Me.getXmlAttribute(XmlElem, KEY_COLOR))
      SCL.Append(SCI)
    Next i

    Return SC

  End Function

#End Region

#Region " Privates "
  ''' <summary>
  ''' Main sync step, run on each timer tick. Order: collect background results and rethrow their
  ''' failures, decide whether a sync is due, export local changes and hand the sync data to the
  ''' worker, import the newest downloaded file, then clean up private categories, refresh views,
  ''' unlock and record configuration changes. The category edit lock taken for a group export or an
  ''' import is released again in Finally.
  ''' </summary>
  Private Sub _Timer_Elapsed() Handles _Timer.Elapsed
    '
    If Me._Busy Then
      Return
    End If
    ' Cleared in Finally on every path, including the early return for an unloading add-in.
    Me._Busy = True
    '
    Dim doQuit As Boolean
    Dim LockEdit As Boolean
    Try
      If PrideTorOutlook.UnloadingAddin Then
        Return
      End If

      Dim newSync As Boolean
      Dim reSync As Boolean

      newSync = False
      reSync = False
      '
      Dim success As Boolean

      Dim SC As SyncLists = Nothing
      Dim CL As CategoryList = Nothing

      Dim ImportFiles As Collection = Nothing
      Dim forbiddenPrivCatsExist As Boolean

      Dim didExport As Boolean
      Dim MasterlistChanged As Boolean
      Dim GroupsChanged As Boolean

      Dim didImport As Boolean
      '
      With Me._SyncData.ServerData
        With .ConfigUser

          ' Anzeigen, daß sich was tut
          Me.getSettings()

          ' Auflstung der Bedingungen fr erneute Synchro

          If .SyncDirection = SyncWorker.SyncDirection.None Then
            ' Set to the resting state on every tick; a Running state from the previous tick was
            ' already turned back to Waiting in Finally.
            Me.CurrentSyncState = SyncWorker.SyncState.IsOn
          Else
            Me.CurrentSyncState = SyncWorker.SyncState.Waiting
          End If

          ' Failures stored by the three background tasks are rethrown here so the handlers below
          ' log them; the settings reader clears its stored failure while doing so.
          PrideTorLogon.AsyncMethod.ThrowLastException()
          SyncHelper.Data.Reader.AsyncMethod.ThrowLastException()
          SyncWorker.AsyncMethod.ThrowLastException()

          ' Three phases: until the first logon succeeds only logons are attempted; the first tick
          ' after that starts a sync once no worker runs; later ticks count time and trigger
          ' logon, settings read and sync by interval.
          If Not PrideTorLogon.FirstLogonSucceeded Then
            If Me._SyncData.ServerLogonFullname.Length > 0 AndAlso Not PrideTorLogon.AsyncMethod.IsRunning Then
              PrideTorLogon.Logon( _
                Me._SyncData.ServerLogonFullname)
            End If

          ElseIf Me._Startup Then
            If Not SyncWorker.AsyncMethod.IsRunning Then
              Me._Startup = False
              newSync = True
            End If

          Else
            Me.incrementTicks()

            ' A logon needs a logon file path, which is empty while no root folder is set.
            If Me._SyncData.ServerLogonFullname.Length > 0 AndAlso Not PrideTorLogon.AsyncMethod.IsRunning Then
              If Me.isNextLogonInterval() Then
                PrideTorLogon.Logon( _
                  Me._SyncData.ServerLogonFullname)
              End If
            End If

            ' A new settings read starts only after the last one has ended; its result is taken by
            ' getSettings at the start of a later tick.
            If Not SyncHelper.Data.Reader.AsyncMethod.IsRunning Then
              If Me.isNextSettingsInterval() Then
                Me._SyncData.ReadAsynchron()
              End If
            End If

            If Not SyncWorker.AsyncMethod.IsRunning Then
              ' A new sync is due when the interval has passed or the configuration calls for a
              ' resync; isNextSyncInterval resets the sync counter when it fires. Or, not OrElse,
              ' so both sides are evaluated.
              newSync = Me.isNextSyncInterval Or Me.isReSyncRequired
            End If

            ' A finished worker round that reports True counts as success: when no new sync is due
            ' this tick, the export is skipped and only the import step runs.
            reSync = Me.GetSyncWorkerResult()

            If Not newSync Then
              success = reSync
            End If

          End If

          If newSync OrElse success Then
            SC = Nothing
            CL = Nothing
            ImportFiles = Nothing
            ' Evaluated before export and import so both cleanup passes act on the state at the
            ' start of this round.
            forbiddenPrivCatsExist = Me.doForbiddenPrivateCatsExist

            ' Exportieren

            If .SyncDirection <> SyncWorker.SyncDirection.None Then
              ' Fresh snapshots for CheckForChanges, loaded only in rounds that exchange data.
              Me._CurrentCategoryList = Me.GetCurrentCategories()
              Me._CurrentGroups = Me.GetCurrentGroups

              If Not success Then    ' no resync expected
                ' Also hands back SC filled with the changes found; SC stays Nothing in a resync
                ' round where this branch does not run.
                success = Me.isExportRequired(SC)

                If success Then
                  ' Changed groups need the edit lock before export; without it nothing is
                  ' exported this tick and the baseline update after the round is skipped, so the
                  ' group changes are found again.
                  If SC.HasChangedCategoryGroups Then
                    ' private loeschen, daher mit der Sperrung beginnen
                    LockEdit = Me._Categories.LockEdit(True)
                    success = LockEdit
                  End If

                  If success Then
                    Me.CurrentSyncState = SyncWorker.SyncState.Running
                    RaiseEvent DataChange()

                    ' exportieren
                    CL = Me.Export(SC)
                    ' Export returns the items just written; they become the skip list for the
                    ' import, so an import in the same round does not overwrite them.
                    didExport = True

                    ' Einspeiseauftrag geben
                    SyncWorker.Invoke(Me._SyncData.Copy)

                    ' The exported state becomes the new baseline, which also empties the
                    ' collections' records of deletions made together with private or public
                    ' groups.
                    Me.UpdateLastCategoryList()
                    Me.UpdateLastGroups()

                    RaiseEvent DataChange()
                  End If
                End If

                ' The worker gets a copy of the sync data in every round that is not a resync,
                ' whether or not anything was exported.
                If Not didExport Then
                  ' Einspeiseauftrag geben
                  SyncWorker.Invoke(Me._SyncData.Copy)
                End If
              End If

              ' Only readable files are returned, in ascending number order; Import applies just
              ' the last of them.
              ImportFiles = Me.getImportFiles
              If ImportFiles.Count > 0 Then
                ' Reuses a lock already taken for the group export; LockEdit is called again only
                ' when no lock is held.
                If Not LockEdit Then
                  LockEdit = Me._Categories.LockEdit(False)
                End If
                success = LockEdit

                If success Then
                  If Me.CurrentSyncState <> SyncWorker.SyncState.Running Then
                    Me.CurrentSyncState = SyncWorker.SyncState.Running
                  End If

                  ' First cleanup pass with deleteCats False: forbidden private categories are
                  ' turned public before the import, and the flag is cleared so the later pass
                  ' does nothing.
                  Me.cleanupForbiddenPrivCats(forbiddenPrivCatsExist, LockEdit, False, MasterlistChanged)

                  RaiseEvent DataChange()
                  ' Import may release the lock on error and set doQuit after repeated failures,
                  ' which is why both are passed by reference.
                  Me.Import(ImportFiles, CL, didImport, MasterlistChanged, GroupsChanged, doQuit, LockEdit)
                End If

              End If

              ' When neither export nor import ran and no group export waits for the lock, the
              ' current state becomes the new baseline; after either of them the baseline was
              ' already taken there.
              If Not doQuit Then
                If (Not didExport AndAlso Not didImport) AndAlso (SC Is Nothing OrElse Not SC.HasChangedCategoryGroups) Then
                  Me.UpdateLastCategoryList()
                  Me.UpdateLastGroups()
                End If
              End If
            End If

            If Not doQuit Then

              ' Second pass with deleteCats True; it only does work when the first pass did not
              ' run, for example when no import file was waiting, and then removes forbidden
              ' private categories instead of turning them public.
              Me.cleanupForbiddenPrivCats(forbiddenPrivCatsExist, LockEdit, True, MasterlistChanged)

              ' RefreshAllQc is told which of master list and groups changed; without such
              ' changes, a changed sync direction still triggers NewSyncInfo.
              If MasterlistChanged OrElse GroupsChanged Then
                ' sicherstellen, dass die Updates angestossen werden
                QcGlobal.RefreshAllQc(MasterlistChanged, GroupsChanged, False, False)
              Else
                If Not Me._ConfigOld.SyncDirection = .SyncDirection Then
                  ' um als gelesen gekennzeichnete Ausfalldaten wieder auf ungelesen zu setzen.
                  QcGlobal.NewSyncInfo()
                End If
              End If

              If LockEdit Then
                LockEdit = Me._Categories.UnlockEdit()
              End If

              ' A changed interval restarts the count so the new interval is measured from now; a
              ' value of 300 then waits 150 ticks.
              If Not .SyncAtInterval = Me._ConfigOld.SyncAtInterval Then
                Me._SyncTicks = 0
              End If

              ' Listeners hear of a configuration that differs from _ConfigOld, or of an applied
              ' import.
              If Not .Compare(Me._ConfigOld, True) OrElse didImport Then
                RaiseEvent DataChange()
              End If
            End If
          End If


          ' Runs once a settings read has been taken and a worker round has finished after it;
          ' until then _ConfigOld keeps the previous configuration, so isReSyncRequired and
          ' isExportRequired keep seeing the change.
          If Me._didGetSettings AndAlso Me._resetSyncConfigChangeStatus Then
            Me.ResetSyncConfigChangeStatus()
          End If

        End With
      End With

    Catch ex1 As PrideTor.Exceptions.AsyncRunningException
      ' A background task still running, or running past its timeout, is only logged; the next
      ' tick tries again.
      PrideTor.Log.WriteMsg(ex1)

    Catch ex2 As PrideTor.Exceptions.TimeoutException
      PrideTor.Log.WriteMsg(ex2)

    Catch ex3 As PrideTorLogon.Exceptions.LimitExceededException
      ' An exceeded logon limit stops the sync without asking.
      PrideTor.Log.WriteMsg(ex3)
      doQuit = True

    Catch ex As Exception
      PrideTor.Log.WriteMsg(ex)
      ' Other errors ask the user only once more than MAX_ERRORS import failures were counted; Yes
      ' stops the sync, No starts counting again from zero.
      If Me._ErrorsCounter > MAX_ERRORS Then
        If MsgBox(Me.GetResource(2000, ex.Message), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
          doQuit = True
        Else
          Me._ErrorsCounter = 0
        End If
      End If

    Finally
      ' Sichern
      If LockEdit Then
        ' Released here on every path so an exception cannot leave the categories locked.
        LockEdit = Me._Categories.UnlockEdit()
      End If
      ' doQuit stops sync with an event so listeners see Off. Otherwise a Running state ends as
      ' Complete and is set back to Waiting, so the next tick starts from a settled state.
      If doQuit Then
        Me.SyncStop(True)
      ElseIf Me.CurrentSyncState = SyncWorker.SyncState.Running Then
        Me.CurrentSyncState = SyncWorker.SyncState.Complete
        Me.CurrentSyncState = SyncWorker.SyncState.Waiting
      End If
      Me._Busy = False
    End Try

  End Sub

  ''' <summary>
  ''' Called on each tick after the first sync, advancing all three interval counters together.
  ''' </summary>
  Private Sub incrementTicks()
    Me._LogonTicks += 1
    Me._SettingsTicks += 1
    Me._SyncTicks += 1
  End Sub

  ''' <summary>
  ''' Does work at most once per tick: after a pass with the lock available, forbiddenPrivCatsExist
  ''' is cleared by reference. A lock it takes stays held for the caller to release;
  ''' MasterlistChanged is set only when categories were saved.
  ''' </summary>
  Private Sub cleanupForbiddenPrivCats(ByRef forbiddenPrivCatsExist As Boolean, ByRef LockEdit As Boolean, ByVal deleteCats As Boolean, ByRef MasterlistChanged As Boolean)
    If forbiddenPrivCatsExist Then
      If Not LockEdit Then
        LockEdit = Me._Categories.LockEdit(False)
      End If
      '
      If LockEdit Then
        If Me.UpdatePrivateCategories(False, deleteCats) Then
          MasterlistChanged = True
        End If
        forbiddenPrivCatsExist = False
      End If
    End If

  End Sub

  ''' <summary>
  ''' Compares the current lists with the last baseline, fills SC and returns True when anything
  ''' changed. Private categories are never exported as added or edited: a changed private
  ''' category is listed as deleted, so the server drops it, and a new one is not listed.
  ''' </summary>
  Private Function CheckForChanges( _
      ByVal SC As SyncLists _
    ) As Boolean
    '
    Dim forceSync As Boolean
    Dim deletedCategoriesByDeletedGroups As CategoryList

    Dim oldCat As CategoryListItem = Nothing
    Dim cat As CategoryListItem = Nothing
    Dim oldGroup As CategoryListItem = Nothing
    Dim group As CategoryListItem = Nothing
    Dim oldList As CategoryList = Nothing
    Dim list As CategoryList = Nothing
    Dim item As CategoryListItem = Nothing

    Dim i As Integer
    Dim j As Integer
    Dim lenCats As Integer
    Dim lenGroups As Integer
    '
    forceSync = False
    '
    ' Kategorien
    '
    For i = 1 To Me._CurrentCategoryList.Count
      ' Categories are matched by name, so a rename shows up as one deletion and one addition.
      cat = Me._CurrentCategoryList(i)
      '
      oldCat = Me._LastCategoryList(cat.Name)
      If oldCat Is Nothing Then
        ' A private category that was never synced is not sent: the shared list may hold one of
        ' that name that this profile never received.
        If Not cat.IsPrivate Then
          SC.AddedCategories.Append(cat)
        End If
        forceSync = True

      Else
        If Not cat.Compare(oldCat) Then
          If cat.IsPrivate Then
            SC.DeletedCategories.Append(cat)
          Else
            SC.EditedCategories.Append(cat)
          End If
          forceSync = True
        End If

      End If

    Next i

    ' Kategorien die durch private Gruppe mitgel?t wurden
    deletedCategoriesByDeletedGroups = Me._Categories.DeletedPrivateCategories
    '
    ' Gelöschte Kategorien
    '
    Dim lenLastCats As Integer = Me._LastCategoryList.Count
    ' Baseline entries missing from the current list were deleted locally; those whose name is
    ' among the categories deleted together with a private group are not sent.
    For i = 1 To lenLastCats
      oldCat = Me._LastCategoryList(i)
      If Me._CurrentCategoryList(oldCat.Name) Is Nothing Then
        If deletedCategoriesByDeletedGroups(oldCat.Name) Is Nothing Then
          SC.DeletedCategories.Append(oldCat)
          forceSync = True
        End If
      End If
    Next i

    '
    ' Gruppen
    '
    lenGroups = Me._CurrentGroups.Count
    ' Here oldGroup holds the current group and group its baseline counterpart.
    For i = 1 To lenGroups
      oldGroup = Me._CurrentGroups(i)
      group = Me._LastGroups(oldGroup.Name)
      '
      If group Is Nothing Then
        ' A new group and all its members are marked Added before export.
        oldGroup.Status = CategoryListItem.CategoryStatusEnum.Added
        list = oldGroup.CategoryList
        lenCats = list.Count
        '
        For j = 1 To lenCats
          list(j).Status = CategoryListItem.CategoryStatusEnum.Added
        Next j
        '
        SC.AddedCategoryGroups.Append(oldGroup)
        forceSync = True

      Else
        ' For an edited group only members absent from the baseline group get Added; the others
        ' keep their status.
        If Not oldGroup.Compare(group) Then
          oldGroup.Status = CategoryListItem.CategoryStatusEnum.Edited
          list = oldGroup.CategoryList
          oldList = group.CategoryList
          lenCats = list.Count
          '
          For j = 1 To lenCats
            item = list(j)
            If oldList(item.Name) Is Nothing Then
              item.Status = CategoryListItem.CategoryStatusEnum.Added
            End If
          Next j
          '
          SC.EditedCategoryGroups.Append(oldGroup)
          forceSync = True
        End If
      End If

    Next i
    '
    ' Gelöschte Gruppen
    '
    deletedCategoriesByDeletedGroups = Me._PublicGroups.DeletedCategoryGroups
    ' Groups listed in the public collection's DeletedCategoryGroups are not reported as deleted.
    Dim lenLastGroups As Integer = Me._LastGroups.Count
    For i = 1 To lenLastGroups
      oldGroup = Me._LastGroups(i)
      group = Me._CurrentGroups(oldGroup.Name)

      If group Is Nothing Then
        If deletedCategoriesByDeletedGroups(oldGroup.Name) Is Nothing Then
          SC.DeletedCategoryGroups.Append(oldGroup)
          forceSync = True
        End If
      End If
    Next i

    Return forceSync

  End Function

  ''' <summary>
  ''' Takes a finished settings read, if any, and checks permissions on every tick. A new
  ''' MasterlistPermissions is built each call; only when it differs from the stored one is it
  ''' forwarded to QcGlobal and kept for the next comparison.
  ''' </summary>
  Private Sub getSettings()
    Dim success As Boolean
    Dim needNewSync As Boolean
    '
    If Me._OldPermissions Is Nothing Then
      Me._OldPermissions = New MasterlistPermissions
    End If

    ' False when no read finished or the read belonged to another root folder; _didGetSettings
    ' then keeps its value.
    success = Me._SyncData.EndReadAsynchron()
    If success AndAlso Not Me._didGetSettings Then
      Me._didGetSettings = True
    End If

    Me._NewPermissions = New MasterlistPermissions

    needNewSync = Not Me._NewPermissions.Compare(Me._OldPermissions)
    If needNewSync Then
      QcGlobal.NewPermissions(Me._NewPermissions)
      Me._OldPermissions = Me._NewPermissions
    End If

  End Sub

  ''' <summary>
  ''' Restarts all tick counts and forgets counted errors; called by SyncStart.
  ''' </summary>
  Private Sub resetCounter()
    Me._SyncTicks = 0
    Me._SettingsTicks = 0
    Me._LogonTicks = 0

    Me._ErrorsCounter = 0

  End Sub

  ''' <summary>
  ''' Collects downloaded files matching FindLocalImportFilenames, sorts them by the number in
  ''' brackets and returns the readable ones from the start of that order. Example, files found as
  ''' [5], [3], [4]: [5] sets min and max to 5 and is added; [3] becomes the new minimum and goes to
  ''' the front; for [4] the loop stops at position 2 and it is inserted there, giving [3], [4],
  ''' [5].
  ''' </summary>
  Private Function getImportFiles() As Collection
    Dim importfiles As New Collection
    Dim readyFiles As New Collection
    '
    Dim maxCategoryFileNo As Integer
    Dim minCategoryFileNo As Integer
    '
    Dim readerFile As SyncWorker.WorkerFile = Nothing
    Dim testfiles() As System.IO.FileInfo = Nothing
    '
    ' Find all existing Import-File
    Dim dir As New PrideTor.Directory(Me._SyncData.LocalDownloadPath)
    Dim i As Integer
    Dim j As Integer
    Dim filenumber As Integer
    '
    If dir.Exists Then
      testfiles = dir.GetFiles(Me._SyncData.FindLocalImportFilenames)

      For i = 0 To testfiles.Length - 1
        If testfiles(i).Name.Length > 0 Then
          filenumber = getNumericValue(testfiles(i).Name)
          '
          If filenumber > maxCategoryFileNo Then
            maxCategoryFileNo = filenumber
          End If

          If minCategoryFileNo = 0 Then
            minCategoryFileNo = maxCategoryFileNo
          ElseIf filenumber < minCategoryFileNo Then
            minCategoryFileNo = filenumber
          End If
          '
          j = filenumber
          Select Case j
            ' A new lowest number goes to the front; the first file found, with min and max equal,
            ' also lands here.
            Case Is = minCategoryFileNo
              If importfiles.Count > 0 Then
                ' Erste Datei aus einer Reihe da rechtzeitig gesperrt das mglich ist
                importfiles.Add(New SyncWorker.WorkerFile(testfiles(i)), , 1)
              Else
                importfiles.Add(New SyncWorker.WorkerFile(testfiles(i)))
              End If

            ' A new highest number goes to the end.
            Case Is = maxCategoryFileNo
              ' jeweils fr aktuellste Datei immer oder wenn erste Datei entfernt wurde
              importfiles.Add(New SyncWorker.WorkerFile(testfiles(i)))

            Case Else
              ' Numbers need not follow each other, so the file goes before the first one with a
              ' higher number.
              j = 1
              Do While j < importfiles.Count AndAlso getNumericValue(importfiles(j).File.Name) < filenumber
                j += 1
              Loop
              importfiles.Add(New SyncWorker.WorkerFile(testfiles(i)), , j)

          End Select
        End If
      Next i

      For i = 1 To importfiles.Count
        readerFile = importfiles(i)
        ' Reading stops at the first file that is not ready, so the returned files always form an
        ' unbroken run from the lowest number.
        If readerFile.Read Then
          readyFiles.Add(readerFile)
        Else
          ' Stop by first file locked / not ready to read
          Exit For
        End If
      Next i

    End If

    Return readyFiles

  End Function

  ''' <summary>
  ''' Builds the prompt shown after too many errors: Tag plus PrideTor.Language.Offset selects the
  ''' German text at 2000 or the English text at 12000, each the error message followed by the
  ''' question; any other sum gives an empty string.
  ''' </summary>
  Private Shadows Function GetResource(ByVal Tag As Integer, Optional ByVal innerMsg As String = "") As String
    Dim tagOffset As Integer = 0
    Dim Msg As String = ""

    If Tag <> 0 Then
      tagOffset = Tag + PrideTor.Language.Offset
      Select Case tagOffset
        Case Is = 2000
          Msg = String.Format("{0}", innerMsg)
          Msg &= vbCrLf & vbCrLf & "Möchten Sie die Synchronisierung abschalten?"

        Case Is = 12000
          Msg = String.Format("{0}", innerMsg)
          Msg &= vbCrLf & vbCrLf & "Do you want to turn off the synchronization?"

      End Select
    End If

    Return Msg

  End Function

  ''' <summary>
  ''' Writes the current category list, private flags included, to the last-categories file in the
  ''' user's application data folder, where LoadLastCategories reads it back as the baseline.
  ''' Failures are logged only.
  ''' </summary>
  Private Sub SaveLastCategories()
    Dim xml As String
    Dim doc As XmlDocument
    Dim file As PrideTor.File
    Dim xmlf As String
    Dim i As Integer
    Dim CI As CategoryListItem
    Dim elem As XmlElement
    Dim root As XmlNode

    Try
      root = Nothing
      elem = Nothing
      CI = Nothing
      doc = Me.CreateXmlDocument(ROOT_CATEGORIES, root)
      For i = 1 To Me._CurrentCategoryList.Count
        CI = Me._CurrentCategoryList(i)
        elem = Me.CreateCategoryNodeForLastCategories(doc, CI)
        root.AppendChild(elem)
      Next i
      '
      xml = doc.InnerXml
      xmlf = PrideTor.Folder.GetFolderUserAppData
      xmlf &= _Settings.LastCategoriesFilename
      file = New PrideTor.File(xmlf)
      file.Write(xml, False)

    Catch ex As Exception
      PrideTor.Log.WriteMsg(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Saves the given groups to the private or public groups file, chosen by the collection's
  ''' IsPrivate flag.
  ''' </summary>
  Friend Sub SaveLocalCategoryGroups(ByVal Groups As CategoryGroups)
    Dim cg As CategoryGroup = Nothing
    Dim doc As XmlDocument
    Dim i As Integer
    Dim item As CategoryListItem = Nothing
    Dim root As XmlNode = Nothing

    doc = Me.CreateXmlDocument(ROOT_CATEGORYGROUPS, root)
    For i = 1 To Groups.Count
      cg = Groups(i)
      item = cg.GetCategoryListItem
      Me.createLocalCategoryGroupsDocument(doc, root, item)
    Next i

    Me.SaveLocalCategoryGroups_ex(doc, Groups.IsPrivate)
  End Sub

  ''' <summary>
  ''' Same as the overload above, for a plain list of group items.
  ''' </summary>
  Friend Sub SaveLocalCategoryGroups(ByVal List As CategoryList)
    Dim doc As XmlDocument
    Dim i As Integer
    Dim item As CategoryListItem = Nothing
    Dim root As XmlNode = Nothing

    doc = Me.CreateXmlDocument(ROOT_CATEGORYGROUPS, root)
    For i = 1 To List.Count
      item = List(i)
      Me.createLocalCategoryGroupsDocument(doc, root, item)
    Next i

    Me.SaveLocalCategoryGroups_ex(doc, List.IsPrivate)
  End Sub

  Private Sub SaveLocalCategoryGroups_ex(ByVal Doc As XmlDocument, ByVal IsPrivate As Boolean)
    Dim xml As String = Doc.InnerXml
    Dim file As PrideTor.File
    Dim path As String = PrideTor.Folder.GetFolderUserAppData

    If IsPrivate Then
      path &= _Settings.PrivateCategoryGroupsFilename
    Else
      path &= _Settings.PublicCategoryGroupsFilename
    End If
    file = New PrideTor.File(path)
    file.Write(xml, False)
  End Sub

  ''' <summary>
  ''' Makes the baseline match the current list and empties the record of categories deleted
  ''' together with private groups, because those deletions are now part of the baseline and
  ''' CheckForChanges would otherwise keep filtering them.
  ''' </summary>
  Private Sub UpdateLastCategoryList()
    Dim i As Integer
    Dim CategoryListItem As CategoryListItem = Nothing
    Dim deletedCategories As CategoryList = Nothing
    '
    Me._LastCategoryList.Clear()
    '
    For i = 1 To Me._CurrentCategoryList.Count
      Me._LastCategoryList.Append(Me._CurrentCategoryList(i))
    Next i
    '
    deletedCategories = Me._Categories.DeletedPrivateCategories
    If Not deletedCategories Is Nothing Then
      deletedCategories.Clear()
    End If

  End Sub

  ''' <summary>
  ''' Replaces the group baseline with a fresh snapshot of the public groups.
  ''' </summary>
  Friend Sub setLastGroups()
    Me._LastGroups = Me.GetCurrentGroups
  End Sub

  ''' <summary>
  ''' Group counterpart of UpdateLastCategoryList; also empties the public collection's record of
  ''' deleted groups.
  ''' </summary>
  Private Sub UpdateLastGroups()
    Dim i As Integer
    Dim CatgoryListItem As CategoryListItem = Nothing
    Dim deletedCatgoryGroups As CategoryList = Nothing
    '
    Me._LastGroups.Clear()
    '
    For i = 1 To Me._CurrentGroups.Count
      Me._LastGroups.Append(Me._CurrentGroups(i))
    Next i
    '
    deletedCatgoryGroups = Me._PublicGroups.DeletedCategoryGroups
    If Not deletedCatgoryGroups Is Nothing Then
      deletedCatgoryGroups.Clear()
    End If

  End Sub

  ''' <summary>
  ''' Applies an import file's category list to the local master list, filling the Added, Edited and
  ''' Deleted lists of ImportLists and saving them through SaveSync. Items in SkipList are left
  ''' alone when the direction is Both or user data may not be replaced. The caller must hold the
  ''' category edit lock; a missing lock is only logged. MadeChanges tells whether anything was
  ''' saved, ColorsUpdated whether a group member's values changed.
  ''' </summary>
  Private Sub UpdateClientCategories( _
      ByVal ImportLists As SyncLists, _
      ByVal SkipList As CategoryList, _
      ByRef MadeChanges As Boolean, _
      ByRef ColorsUpdated As Boolean _
    )
    Dim allowPrivate As Boolean
    Dim checkSkipList As Boolean
    Dim added As CategoryList
    Dim deleted As CategoryList
    Dim edited As CategoryList
    Dim i As Integer
    Dim current As CategoryListItem
    Dim changed As Boolean
    Dim replaceColors As Boolean
    Dim config As SyncConfig
    Dim imported As CategoryListItem
    Dim importList As CategoryList
    Dim skip As Boolean

    Try
      If Not Me._Categories.IsLockEdit Then
        Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
      End If
    Catch ex As Exception
      PrideTor.Log.WriteMsg(ex)
    End Try

    current = Nothing
    importList = Nothing
    imported = Nothing
    added = Nothing
    edited = Nothing
    deleted = Nothing

    config = Me._SyncData.ServerData.ConfigUser

    MadeChanges = False
    ColorsUpdated = False
    allowPrivate = config.AllowPrivateCategories
    replaceColors = config.ReplaceUserColors

    importList = ImportLists.ImportFileCategories
    added = ImportLists.AddedCategories
    edited = ImportLists.EditedCategories
    deleted = ImportLists.DeletedCategories

    If Not SkipList Is Nothing Then
      If config.SyncDirection = SyncWorker.SyncDirection.Both Then
        checkSkipList = True
      ElseIf Not config.ReplaceAnyUserData Then
        checkSkipList = True
      End If
    End If
    '
    ' Gelöschte Kategorien
    '
    For i = Me._CurrentCategoryList.Count To 1 Step -1
      skip = False
      current = Me._CurrentCategoryList(i)
      If checkSkipList Then
        If Not SkipList(current.Name) Is Nothing Then
          skip = True
        End If
      End If

      If Not skip Then
        ' A local category absent from the import file is deleted, except a private one while
        ' private categories are allowed.
        If importList(current.Name) Is Nothing Then
          If Not allowPrivate Then
            current.Status = CategoryListItem.CategoryStatusEnum.Deleted
            deleted.Append(current)
            changed = True
          ElseIf Not current.IsPrivate Then
            current.Status = CategoryListItem.CategoryStatusEnum.Deleted
            deleted.Append(current)
            changed = True
          End If
        End If
      End If
    Next i
    '
    ' Neue und geänderte Kategorien
    '
    For i = 1 To importList.Count
      skip = False
      imported = importList(i)
      If checkSkipList Then
        If Not SkipList(imported.Name) Is Nothing Then
          skip = True
        End If
      End If

      If Not skip Then
        current = Me._CurrentCategoryList(imported.Name)
        If Not current Is Nothing Then
          ' A category present on the server cannot stay private: it turns public and counts as
          ' edited.
          If current.IsPrivate Then
            current.IsPrivate = False
            current.Status = CategoryListItem.CategoryStatusEnum.Edited
          End If

          If Not current.IsPrivate Then
            ' Server colors overwrite local ones only with ReplaceUserColors; local 3 and server 7
            ' give 7 and an edit.
            If replaceColors Then
              If current.Color <> imported.Color Then
                current.Color = imported.Color
                current.Status = CategoryListItem.CategoryStatusEnum.Edited
              End If
            End If
          End If

          If current.Status = CategoryListItem.CategoryStatusEnum.Edited Then
            edited.Append(current)
            changed = True
            ' Edited values are pushed into both group collections so their member colors match.
            If Me._PrivateGroups.UpdateValues(current) Then
              ColorsUpdated = True
            End If
            If Me._PublicGroups.UpdateValues(current) Then
              ColorsUpdated = True
            End If
          End If
        Else
          ' A server category unknown locally is added as it came.
          imported.Status = CategoryListItem.CategoryStatusEnum.Added
          added.Append(imported)
          changed = True
        End If
      End If
    Next i

    If changed Then
      Me._Categories.SaveSync(ImportLists)
      MadeChanges = True
    End If

  End Sub

  ''' <summary>
  ''' Applies an import file's groups to the local public groups. A skipped group, one this client
  ''' just exported, is merged instead of replaced; other groups are replaced wholesale when they
  ''' differ, added when new and deleted when absent from the file. Changes are saved through the
  ''' public collection's SaveSync.
  ''' </summary>
  Private Sub UpdateClientGroups( _
      ByVal ImportLists As SyncLists, _
      ByVal SkipList As CategoryList, _
      ByRef MadeChanges As Boolean _
    )
    Dim checkSkipList As Boolean
    Dim changed As Boolean
    Dim added As CategoryList
    Dim edited As CategoryList
    Dim deleted As CategoryList
    Dim i As Integer
    Dim j As Integer
    Dim item As CategoryListItem
    Dim list As CategoryList
    Dim importedList As CategoryList
    Dim current As CategoryListItem = Nothing
    Dim skip As Boolean
    Dim isSkipped As Boolean
    Dim config As SyncConfig
    Dim imported As CategoryListItem
    Dim importList As CategoryList = Nothing
    imported = Nothing
    Dim skipped As CategoryListItem = Nothing

    added = Nothing
    edited = Nothing
    deleted = Nothing
    list = Nothing
    importedList = Nothing
    item = Nothing

    config = Me._SyncData.ServerData.ConfigUser

    MadeChanges = False
    importList = ImportLists.ImportFileCategoryGroups
    added = ImportLists.AddedCategoryGroups
    edited = ImportLists.EditedCategoryGroups
    deleted = ImportLists.DeletedCategoryGroups

    ' Unlike categories, groups are skipped only with two-way sync; ReplaceAnyUserData plays no
    ' part.
    If Not SkipList Is Nothing Then
      If config.SyncDirection = SyncWorker.SyncDirection.Both Then
        checkSkipList = True
      End If
    End If
    '
    ' Gelöschte Gruppen
    '
    For i = Me._CurrentGroups.Count To 1 Step -1
      skip = False
      current = Me._CurrentGroups(i)
      If checkSkipList Then
        If Not SkipList(current.Name) Is Nothing Then
          skip = True
        End If
      End If

      If Not skip Then
        If importList(current.Name) Is Nothing Then
          current.Status = CategoryListItem.CategoryStatusEnum.Deleted
          deleted.Append(current)
          changed = True
        End If
      End If
    Next i
    '
    ' Neue und geänderte Gruppen
    '
    For i = 1 To importList.Count
      isSkipped = False
      imported = importList(i)
      If checkSkipList Then
        skipped = SkipList(imported.Name)
        If Not skipped Is Nothing Then
          isSkipped = True
        End If
      End If

      If isSkipped Then
        list = skipped.CategoryList
        importedList = imported.CategoryList

        ' Backward, so removal by name does not shift members still to visit; only members with
        ' status OK are removed, so members added locally survive the merge.
        For j = list.Count To 1 Step -1
          item = list(j)
          If item.Status = CategoryListItem.CategoryStatusEnum.OK Then
            If importedList(item.Name) Is Nothing Then
              list.Remove(item.Name)
              skipped.Status = CategoryListItem.CategoryStatusEnum.Edited
            End If
          End If
        Next j

        ' Server members missing locally are appended as Added, and the group is then reported as
        ' edited.
        For j = 1 To importedList.Count
          item = importedList(j)
          If list(item.Name) Is Nothing Then
            item.Status = CategoryListItem.CategoryStatusEnum.Added
            list.Append(item)
            skipped.Status = CategoryListItem.CategoryStatusEnum.Edited
          End If
        Next j

        If skipped.Status = CategoryListItem.CategoryStatusEnum.Edited Then
          edited.Append(skipped)
        End If

      Else
        current = Me._CurrentGroups(imported.Name)
        If Not current Is Nothing Then
          If Not current.Compare(imported) Then
            list = current.CategoryList
            importedList = imported.CategoryList
            ' The local member list is rebuilt from the server copy, every member marked Added.
            list.Clear()
            For j = 1 To importedList.Count
              item = importedList(j)
              item.Status = CategoryListItem.CategoryStatusEnum.Added
              list.Append(item)
            Next j
            current.Status = CategoryListItem.CategoryStatusEnum.Edited
            edited.Append(current)
            changed = True
          End If
        Else
          imported.Status = CategoryListItem.CategoryStatusEnum.Added
          importedList = imported.CategoryList
          For j = 1 To importedList.Count
            item = importedList(j)
            item.Status = CategoryListItem.CategoryStatusEnum.Added
          Next j
          added.Append(imported)
          changed = True
        End If
      End If
    Next i

    If changed Then
      Me._PublicGroups.SaveSync(ImportLists)
      MadeChanges = True
    End If

  End Sub

  ''' <summary>
  ''' Reconciles private categories with whether the server allows them. At init with private
  ''' allowed, stale names leave the private set and each current category missing from the baseline
  ''' becomes private. At init without, all private categories are removed from both lists. Later
  ''' calls act only when private categories are forbidden: they remove (DeleteCats) or unmark them,
  ''' retake the baseline and clear the private flag on the categories. Returns True only when
  ''' deletions were saved.
  ''' </summary>
  Friend Function UpdatePrivateCategories( _
      ByVal CalledByInit As Boolean, _
      ByVal DeleteCats As Boolean _
    ) As Boolean
    '
    ' Deletes private categories if CalledByInit is true,
    '   else deletes or sets private status to false
    '
    Dim i As Integer
    '
    Dim SC As SyncLists
    Dim CD As CategoryList
    Dim CL As CategoryList
    Dim CI As CategoryListItem
    Dim CO As CategoryListItem
    Dim Changed As Boolean
    '
    Dim cat As Category

    Try
      If Not Me._Categories.IsLockEdit Then
        Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
      End If
    Catch ex As Exception
      PrideTor.Log.WriteMsg(ex)
    End Try

    Dim App As Application = ThisApp.Application
    SC = Nothing
    CD = Nothing
    CL = Nothing
    CI = Nothing
    CO = Nothing
    cat = Nothing
    '
    Dim PrivCats As CategoriesPrivate = Nothing
    Dim name As String = ""
    '
    With Me._SyncData.ServerData
      With .ConfigUser
        PrivCats = App.PrivateCategories
        If CalledByInit Then
          If .AllowPrivateCategories Then
            ' Backward, so removing by name does not skip entries.
            For i = PrivCats.Count To 1 Step -1
              name = PrivCats(i)
              If Me._CurrentCategoryList(name) Is Nothing Then
                PrivCats.Remove(name)
              End If
            Next i
            '
            ' organize database
            For i = 1 To Me._CurrentCategoryList.Count
              CI = Me._CurrentCategoryList(i)
              CO = Me._LastCategoryList(CI.Name)
              ' Categories never synced, that is absent from the baseline, start out private.
              If CO Is Nothing Then
                PrivCats.Add(CI.Name)
                CI.IsPrivate = True
              End If
            Next i
          Else
            PrivCats.Clear()
            ' do we allow private groups
            Me.DelPrivCategoriesFromList(Me._LastCategoryList, True)
            Me.DelPrivCategoriesFromList(Me._CurrentCategoryList, True)
          End If
        Else
          If Not .AllowPrivateCategories Then
            PrivCats.Clear()
            ' do we allow private groups
            SC = Me.DelPrivCategoriesFromList(Me._CurrentCategoryList, DeleteCats)
            '
            Me.UpdateLastCategoryList()
            '
            With Me._Categories
              For i = 2 To .Count(True)
                cat = .Item(i, False)
                If .DoUpdateCategory(cat) Then
                  If cat.IsPrivate Then
                    cat.IsStart = True
                    cat.IsPrivate = False
                    cat.IsStart = False
                    .Raise_ItemChange(cat)
                  End If
                End If
              Next i
            End With
            If Not SC Is Nothing Then
              If SC.HasChangedCategories Then
                Changed = Me._Categories.SaveSync(SC)
              End If
            End If
          End If
        End If
      End With
    End With
    '
    If PrivCats.Changed Then
      ' The private set is written only when one of the branches changed it.
      PrivCats.Save()
    End If
    '
    Return Changed
  End Function

  ''' <summary>
  ''' Walks backward because items are removed by index. With DeleteCats, private items are removed,
  ''' marked Deleted and collected in the returned SyncLists; without it they just become public and
  ''' Nothing is returned.
  ''' </summary>
  Private Function DelPrivCategoriesFromList( _
      ByVal List As CategoryList, _
      ByVal DeleteCats As Boolean _
    ) As SyncLists
    '
    Dim SC As SyncLists = Nothing
    Dim CD As CategoryList = Nothing
    Dim CI As CategoryListItem = Nothing
    '
    Dim i As Integer

    If DeleteCats Then
      SC = New SyncLists
      CD = SC.DeletedCategories   ' to delete
    End If

    For i = List.Count To 1 Step -1
      CI = List(i)
      If CI.IsPrivate Then
        If DeleteCats Then
          CI.Status = CategoryListItem.CategoryStatusEnum.Deleted
          CD.Append(CI)
          List.Remove(i)
        Else
          CI.IsPrivate = False
        End If
      End If

    Next i

    Return SC
  End Function

  ''' <summary>
  ''' True only when the server forbids private categories and this client still has some.
  ''' </summary>
  Private Function doForbiddenPrivateCatsExist() As Boolean
    With Me._SyncData.ServerData
      With .ConfigUser
        If Not .AllowPrivateCategories Then
          Return ThisApp.Application.PrivateCategories.Count > 0
        End If
      End With
    End With
    Return False
  End Function

  ''' <summary>
  ''' Writes one export file to the download folder: a root element holding a categories part (added
  ''' and edited public categories, deleted categories) and a groups part (added, edited and deleted
  ''' groups). The file name comes from GetNextFreeFileName with the local export name and the
  ''' pattern " [*]". Returns every item written, for use as the import skip list.
  ''' </summary>
  Private Function Export(ByVal ExportLists As SyncLists) As CategoryList
    ' create list with private items for other db
    Dim newList As New CategoryList
    '
    Dim CatsRoot As XmlNode = Nothing
    Dim XmlDoc As XmlDocument
    '
    XmlDoc = Me.CreateXmlDocument(ROOT_NAME, CatsRoot)
    ' create category nodes
    Dim CategoriesNode As XmlNode = XmlDoc.CreateElement(ROOT_CATEGORIES)
    CatsRoot.AppendChild(CategoriesNode)
    ' create groups node
    Dim GroupsNode As XmlNode = XmlDoc.CreateElement(ROOT_CATEGORYGROUPS)
    CatsRoot.AppendChild(GroupsNode)
    ' content
    Me.addCategoriesToExportDocument(ExportLists.AddedCategories, newList, XmlDoc, CategoriesNode, ActionAdd, True)
    Me.addCategoriesToExportDocument(ExportLists.EditedCategories, newList, XmlDoc, CategoriesNode, ActionEdit, True)
    Me.addCategoriesToExportDocument(ExportLists.DeletedCategories, newList, XmlDoc, CategoriesNode, ActionDeleted, False)
    ' content
    Me.addGroupsToExportDocument(ExportLists.AddedCategoryGroups, newList, XmlDoc, GroupsNode, ActionAdd, False)
    Me.addGroupsToExportDocument(ExportLists.EditedCategoryGroups, newList, XmlDoc, GroupsNode, ActionEdit, False)
    Me.addGroupsToExportDocument(ExportLists.DeletedCategoryGroups, newList, XmlDoc, GroupsNode, ActionDeleted, True)
    '
    ' Create PrideTor.File from XmlDocument
    Dim fileCont As String = XmlDoc.InnerXml
    Dim filename As String
    filename = PrideTor.File.GetNextFreeFileName( _
      Me._SyncData.LocalExportFilename, _
      Me._SyncData.LocalDownloadPath, False, " [*]")
    Dim fileData As New PrideTor.File(filename)
    fileData.Write(fileCont, False)
    '
    Return newList
  End Function

  ''' <summary>
  ''' Adds every public current category; isExportRequired uses it when the full list must go out.
  ''' </summary>
  Private Sub GetAllPublicCategories(ByVal AddedCategories As CategoryList)
    Dim i As Integer
    Dim CI As CategoryListItem
    '
    For i = 1 To Me._CurrentCategoryList.Count
      CI = Me._CurrentCategoryList(i)
      If Not CI.IsPrivate Then
        AddedCategories.Append(CI)
      End If
    Next i
  End Sub

  ''' <summary>
  ''' Loads the master list; if loading fails or yields Nothing, falls back to a new list holding
  ''' the baseline's items, or to an empty list before any baseline exists, so callers always get a
  ''' list.
  ''' </summary>
  Private Function GetCurrentCategories() As CategoryList
    '
    Dim i As Integer
    Dim CI As CategoryListItem = Nothing
    Dim CO As CategoryList = Nothing
    Dim MasterList As Masterlist = Nothing
    '
    '
    Try
      MasterList = New Masterlist
      CO = MasterList.Load
    Catch ex As Exception
      PrideTor.Log.WriteMsg(ex)
    End Try
    '
    If CO Is Nothing Then
      CO = New CategoryList
      If Not Me._LastCategoryList Is Nothing Then
        For i = 1 To Me._LastCategoryList.Count
          CO.Append(Me._LastCategoryList(i))
        Next i
      End If
    End If
    '
    Return CO
    '
  End Function

  ''' <summary>
  ''' Builds a new list of group items from the public groups only; private groups take no part in
  ''' sync.
  ''' </summary>
  Private Function GetCurrentGroups() As CategoryList
    Dim i As Integer
    Dim list As New CategoryList
    Dim cg As CategoryListItem
    '
    For i = 1 To Me._PublicGroups.Count
      cg = Me._PublicGroups(i).GetCategoryListItem
      list.Append(cg)
    Next i
    '
    Return list
    '
  End Function

  ''' <summary>
  ''' Returns the text between the last "[" and the last "]", converted to Integer; "Categories
  ''' [12].xml" gives 12; a name without a number in brackets gives 0.
  ''' </summary>
  Private Function getNumericValue(ByVal Fullname As String) As Integer
    Dim pos2 As Integer
    Dim pos1 As Integer
    pos2 = Fullname.LastIndexOf("]")
    pos1 = If(pos2 < 0, -1, Fullname.LastIndexOf("[", pos2))
    If pos1 < 0 Then Return 0
    Return Fullname.Substring(pos1 + 1, pos2 - pos1 - 1)
  End Function

  ' Synchro Import File(s)
  ' do Not ---Log--- if reject: File is already locked (creating) by another user

  Private Sub Import( _
    ByVal ImportFiles As Collection, _
    ByVal ExportedList As CategoryList, _
    ByRef didImport As Boolean, _
    ByRef MasterlistChanged As Boolean, _
    ByRef GroupsChanged As Boolean, _
    ByRef doQuit As Boolean, _
    ByRef LockEdit As Boolean _
  )
    ' Only the last file in ImportFiles, the highest numbered, is parsed; the earlier ones are
    ' deleted unread. Categories are applied before groups, each with ExportedList as skip list.
    ' On a failure the file is moved to the error folder instead of deleted, the lock is released,
    ' and after more than MAX_ERRORS failures doQuit stops the sync.
    Dim i As Integer

    ' Default - Category-Group - Models
    Dim doc As XmlDocument = Nothing
    Dim rootlist As XmlNode = Nothing
    Dim rootgroup As XmlNode = Nothing
    Dim rootgroupcats As XmlNode = Nothing

    Dim tempgroup As SyncLists = Nothing
    Dim file As SyncWorker.WorkerFile = Nothing
    Dim errorFilename As String = ""

    Dim ColorsUpdated As Boolean
    Dim GroupsUpdated As Boolean

    For i = 1 To ImportFiles.Count
      If Not doQuit Then
        file = ImportFiles(i)
        ' file has been locked
        If i = ImportFiles.Count Then
          Try
            doc = New XmlDocument
            doc.LoadXml(file.Data)

            ' A file without a root element or without its categories child goes through the error
            ' path below.
            rootlist = Me.GetRootNode(doc.ChildNodes, ROOT_NAME)
            If rootlist Is Nothing Then
              Throw New System.NullReferenceException( _
                String.Format(ThisApp.GetResource(4802), file.File.FullName))
            End If
            rootgroupcats = Me.GetRootNode(rootlist.ChildNodes, ROOT_CATEGORIES)
            If rootgroupcats Is Nothing Then
              Throw New System.NullReferenceException( _
                String.Format(ThisApp.GetResource(4802), file.File.FullName))
            End If

            tempgroup = Me.XmlToCategoryList(rootgroupcats.ChildNodes, True)


            Me.UpdateClientCategories(tempgroup, ExportedList, didImport, ColorsUpdated)
            ' After an applied import, tempgroup.NewMasterlist becomes current and baseline;
            ' deleted categories or changed colors also mark the groups as changed.
            If didImport Then
              MasterlistChanged = True
              Me._CurrentCategoryList = tempgroup.NewMasterlist
              Me.UpdateLastCategoryList()
              ' if categories are deleted we also have to sync groups to avoid black category at initial group load
              If tempgroup.DeletedCategories.Count <> 0 Then
                GroupsChanged = True
              ElseIf ColorsUpdated Then
                GroupsChanged = True
              End If
            End If

            rootgroup = Me.GetRootNode(rootlist.ChildNodes, ROOT_CATEGORYGROUPS)
            ' A file without a groups part is treated as an empty group list, which deletes every
            ' local public group that is not skipped.
            If Not rootgroup Is Nothing Then
              tempgroup = Me.XmlToCategoryGroups(rootgroup.ChildNodes)
            Else
              tempgroup = New SyncLists
            End If

            Me.UpdateClientGroups(tempgroup, ExportedList, GroupsUpdated)
            If GroupsUpdated Then
              GroupsChanged = True
              Me._CurrentGroups = tempgroup.NewGroups
              Me.UpdateLastGroups()
            End If

          Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)

            If LockEdit Then
              LockEdit = Me._Categories.UnlockEdit
            End If
            Me._ErrorsCounter += 1
            If Me._ErrorsCounter > MAX_ERRORS Then
              doQuit = True
            End If

            ' file is set to Nothing after the move so the delete below does not run on it.
            errorFilename = Me.moveErrorFile(file.File)
            errorFilename = String.Format(ThisApp.GetResource(4012), errorFilename)
            PrideTor.Log.WriteMsg(errorFilename, True, "", "")
            file = Nothing
            didImport = False
          End Try

        End If
      End If
      '
      ' delete common
      If Not file Is Nothing Then
        ' Handled files are deleted here; a file moved to the error folder is Nothing by now.
        file.File.Delete()
      End If
    Next i
    '
    ' Und auf keinen Fall neue Untergruppen erzeugen!!!
    If Not doQuit Then
      RaiseEvent DataChange()
      ' The default category group is updated only after an import that changed the master list.
      If didImport AndAlso MasterlistChanged Then
        Me._Categories.UpdateDefaultCategoryGroup(True)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Moves a failed import file into the error folder under a name built from LocalImportFilename,
  ''' by copying and then deleting. Returns the new name, or an empty string when File is Nothing or
  ''' the move fails; the failure is logged.
  ''' </summary>
  Private Function moveErrorFile(ByVal File As System.IO.FileInfo) As String
    Try
      If File Is Nothing Then
        Return ""
      End If
      '
      Dim path As New PrideTor.Directory(Me._SyncData.LocalErrorFilesPath)
      Dim fname As String
      fname = PrideTor.File.GetNextFreeFileName(Me._SyncData.LocalImportFilename, Me._SyncData.LocalErrorFilesPath, False, " [*]")

      Dim newfile As IO.FileInfo = File.CopyTo(fname, False)
      File.Delete()
      Return fname
    Catch ex As Exception
      PrideTor.Log.WriteMsg(ex)
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Always hands back a new SyncLists through ExportLists. With two-way sync and an old direction
  ''' that sent nothing (None or Import), or with a changed master list path, every public
  ''' category is added first, so the export carries the full public list. Sent every time, the
  ''' full list would add back on the server what other users have deleted.
  ''' </summary>
  Private Function isExportRequired( _
    ByRef ExportLists As SyncLists _
  ) As Boolean
    '
    Dim AddedCategories As CategoryList
    ExportLists = New SyncLists
    '
    Dim config As SyncConfig
    Dim oldconfig As SyncConfig
    Dim IsRequired As Boolean

    IsRequired = False

    With Me._SyncData.ServerData
      config = .ConfigUser
    End With

    oldconfig = Me._SyncData.ConfigOld

    If config.SyncDirection = SyncWorker.SyncDirection.Both Then
      Select Case oldconfig.SyncDirection
        Case SyncWorker.SyncDirection.None, SyncWorker.SyncDirection.Import
          IsRequired = True
      End Select

      If Not IsRequired Then
        If Not (config.LastMasterlistPath = oldconfig.LastMasterlistPath) Then
          IsRequired = True
        End If
      End If
    End If

    If IsRequired Then
      AddedCategories = ExportLists.AddedCategories
      Me.GetAllPublicCategories(AddedCategories)
      ' Runs for the remaining lists; the answer then comes from ExportLists as a whole rather
      ' than from CheckForChanges alone.
      Me.CheckForChanges(ExportLists)

      Return ExportLists.HasChangedItems

    Else
      Return Me.CheckForChanges(ExportLists)

    End If

  End Function

  ''' <summary>
  ''' A resync is needed when the direction moved to a higher enum value than the acknowledged one,
  ''' or when the list folder differs ignoring case; never with direction None. Both stay true until
  ''' ResetSyncConfigChangeStatus replaces _ConfigOld.
  ''' </summary>
  Private Function isReSyncRequired() As Boolean
    Dim config As SyncConfig
    Dim oldconfig As SyncConfig
    Dim IsRequired As Boolean

    IsRequired = False

    With Me._SyncData.ServerData
      config = .ConfigUser
    End With

    oldconfig = Me._SyncData.ConfigOld

    If config.SyncDirection <> SyncWorker.SyncDirection.None Then
      If config.SyncDirection > oldconfig.SyncDirection Then
        IsRequired = True
      End If

      If Not IsRequired Then
        If Not (config.LastMasterlistPath.ToLower = oldconfig.LastMasterlistPath.ToLower) Then
          IsRequired = True
        End If
      End If

    End If

    Return IsRequired

  End Function

  ''' <summary>
  ''' Fires when the logon interval has passed or none has been chosen yet, then picks the next one
  ''' at random: Random.Next(5, 11) yields 5 to 10, so 300 to 600 seconds, or 150 to 300 ticks.
  ''' </summary>
  Private Function isNextLogonInterval() As Boolean
    '
    ' Liegt die nächste Logonprüfung vor dem nächsten Sync, resynchronisieren
    '
    If Me._LogonTicks * _TimerInterval >= Me._LogonInterval _
    OrElse Me._LogonInterval = 0 Then
      Me._LogonTicks = 0
      Me._LogonInterval = Me._Random.Next(5, 11) * 60
      Return True
    End If
    '
    Return False
  End Function

  ''' <summary>
  ''' Settings are reread at the sync interval clamped to at most Sync1m and at least 10; with an
  ''' interval of 4 they are reread every 5 ticks, that is 10 seconds.
  ''' </summary>
  Private Function isNextSettingsInterval() As Boolean
    '
    ' Mindestens 2 Ticks von TimerInterval zwischen zwei Ausführungen, -
    ' Maximal 60s-Intervälle
    '
    With Me._SyncData.ServerData
      With .ConfigUser
        Dim interval As SyncWorker.SyncInterval
        interval = .SyncAtInterval
        If interval > SyncWorker.SyncInterval.Sync1m Then
          interval = SyncWorker.SyncInterval.Sync1m
        ElseIf interval < 10 Then
          interval = CType(10, SyncWorker.SyncInterval)
        End If
        '
        If Me._SettingsTicks * _TimerInterval >= interval Then
          Me._SettingsTicks = 0
          Return True
        End If
      End With
    End With
    '
    Return False

  End Function

  ''' <summary>
  ''' Unclamped: with SyncAtInterval 60 the check fires after 30 ticks and counting restarts; an
  ''' interval of 0 fires on every tick.
  ''' </summary>
  Private Function isNextSyncInterval() As Boolean
    Dim AtInterval As Integer

    With Me._SyncData.ServerData
      With .ConfigUser
        AtInterval = .SyncAtInterval
      End With
    End With

    If Not (Me._SyncTicks * _TimerInterval < AtInterval) Then
      Me._SyncTicks = 0
      Return True
    End If

    Return False
  End Function

  ''' <summary>
  ''' Reads the baseline file. Returns an empty list when the file is missing, but Nothing when it
  ''' exists and cannot be parsed or lacks a categories root; Init relies on that difference to
  ''' choose its fallback.
  ''' </summary>
  Private Function LoadLastCategories() As CategoryList
    Dim xmlf As String
    Dim Lcr As CategoryList = Nothing
    Dim tempgroup As SyncLists = Nothing
    Dim doc As XmlDocument = Nothing
    Dim rootlist As XmlNode = Nothing

    xmlf = PrideTor.Folder.GetFolderUserAppData
    xmlf &= _Settings.LastCategoriesFilename
    Dim file As New PrideTor.File(xmlf)

    If file.Exists Then
      Dim xml As String = file.Read(True)

      Try
        doc = New XmlDocument
        doc.LoadXml(xml)

        rootlist = Me.GetRootNode(doc.ChildNodes, ROOT_CATEGORIES)
        If rootlist Is Nothing Then
          Throw New System.NullReferenceException( _
            String.Format(ThisApp.GetResource(4802), xmlf))
        End If

        tempgroup = Me.XmlToCategoryList(rootlist.ChildNodes, False)
        Lcr = tempgroup.ImportFileCategories

      Catch ex As Exception
        PrideTor.Log.WriteMsg(ex)
      End Try
    Else
      PrideTor.Log.WriteMsg("No LastCategories.xml")
      Lcr = New CategoryList
    End If

    Return Lcr
  End Function

  ''' <summary>
  ''' Clears the collection and reloads it from the private or public groups file; unparsable
  ''' content is logged and loads as no groups. For the private collection, the default group
  ''' (filled with all categories) and the last-used group are created when missing, and the file is
  ''' then rewritten with them. IsStart is set while loading and pending updates are cancelled
  ''' afterwards.
  ''' </summary>
  Friend Sub LoadLocalCategoryGroups(ByVal Groups As CategoryGroups)
    Dim xml As String = ""
    Dim doc As XmlDocument = Nothing
    Dim path As String
    Dim addDefaultGroups As Boolean
    Dim rootgroup As XmlNode = Nothing
    Dim CategoryGroup As CategoryGroup = Nothing
    Dim name As String

    Groups.Clear()

    path = PrideTor.Folder.GetFolderUserAppData
    If Groups.IsPrivate Then
      path &= _Settings.PrivateCategoryGroupsFilename
    Else
      path &= _Settings.PublicCategoryGroupsFilename
    End If
    Dim File As New PrideTor.File(path)

    xml = File.Read(True)
    If xml.Length > 0 Then
      Try
        doc = New XmlDocument
        doc.LoadXml(xml)
      Catch ex As Exception
        PrideTor.Log.WriteMsg(ex)
        doc = Nothing
      End Try

      If doc Is Nothing Then
        doc = Me.CreateXmlDocument(ROOT_CATEGORYGROUPS, rootgroup)
      Else
        rootgroup = Me.GetRootNode(doc.ChildNodes, ROOT_CATEGORYGROUPS)
      End If
      ' Reached only when a parsed file has no groups root; the collection stays cleared.
      If rootgroup Is Nothing Then
        Throw New System.NullReferenceException( _
          String.Format(ThisApp.GetResource(4802), path))
      End If
      '
      Groups.IsStart = True
      '
      ' private groups eintragen
      Me.getGroupsFromXml(rootgroup.ChildNodes, Groups)
    End If
    '
    ' Add Default-Group
    If Groups.IsPrivate Then
      name = ThisApp.Globals.Key_DefaultCatGroup
      If Groups(name) Is Nothing Then
        CategoryGroup = Groups.Add(name)
        Me.createDefaultCategoryGroup( _
          CategoryGroup)
        addDefaultGroups = True
      End If
      '
      name = ThisApp.Globals.Key_LastUsedCatGroup
      If Groups(name) Is Nothing Then
        Groups.Add(name)
        addDefaultGroups = True
      End If
    End If

    Groups.IsStart = False
    Groups.CancelUpdate(False)

    If addDefaultGroups Then
      Me.SaveLocalCategoryGroups(Groups)
    End If

  End Sub

  ''' <summary>
  ''' Adds one group per element, taking members from its first child only and colors from the local
  ''' categories of the same name, so saved colors never override the category colors.
  ''' </summary>
  Private Sub getGroupsFromXml( _
      ByVal Childs As XmlNodeList, _
      ByVal Groups As CategoryGroups _
    )
    ' --- <category name="NAME">Tag</category>

    Dim Cg As CategoryGroup
    Dim Cat As Category
    '
    Dim lgElem As XmlElement
    Dim agElem As XmlElement
    Dim lgChilds As XmlNodeList
    Dim agChilds As XmlNodeList
    Dim i As Integer
    Dim j As Integer
    '
    Dim item As CategoryListItem
    Dim CategoryList As CategoryList
    '
    For i = 0 To Childs.Count - 1
      lgElem = Childs(i)
      Cg = Groups.Add(Me.getXmlAttribute(lgElem, KEY_NAME))
      CategoryList = Cg.CategoryList
      '
      lgChilds = lgElem.ChildNodes
      If lgChilds.Count > 0 Then
        agElem = lgChilds(0)
        agChilds = agElem.ChildNodes
        '
        If agChilds.Count > 0 Then
          ' Sicherstellen, dass die Farben der Gruppe mit denen der Kategorien bereinstimmen
          For j = 0 To agChilds.Count - 1
            agElem = agChilds(j)
            item = New CategoryListItem
            item.Name = Me.getXmlAttribute(agElem, KEY_NAME)
            Cat = Me._Categories.Item(item.Name, True)
            '
            If Not Cat Is Nothing Then
              item.Color = Cat.Color  ' immer Sync
            End If

            CategoryList.Append(item)
          Next j
        End If
      End If
    Next i
  End Sub

  ''' <summary>
  ''' Takes the sync worker's result: Nothing means no finished round is waiting. A finished round,
  ''' once settings have been read, schedules ResetSyncConfigChangeStatus at the end of the tick.
  ''' Returns the round's Boolean outcome.
  ''' </summary>
  Private Function GetSyncWorkerResult() As Boolean
    Dim methodResult As SyncWorker.AsyncMethod.MethodResult
    methodResult = SyncWorker.AsyncMethod.Result()

    If methodResult Is Nothing Then
      ' Running 
      Return False
    Else
      If Me._didGetSettings Then
        Me._resetSyncConfigChangeStatus = True
      End If

      Return methodResult.Data
    End If
  End Function

  ''' <summary>
  ''' Accepts the live configuration: _ConfigOld is overwritten with ConfigUser, written to the
  ''' local LastConfig file only when it differed, and both gating flags are cleared so the next
  ''' reset again waits for a new settings read and worker round.
  ''' </summary>
  Private Sub ResetSyncConfigChangeStatus()
    ' Frühestens nachdem Synchronisierendes geöffnet worden ist und die Einstellungen
    ' ausgewertet worden sind, kann der alte Status zurückgesetzt werden.

    Dim Latest As SyncConfig
    Dim ConfigChangedOldStatus As Boolean

    With Me._SyncData.ServerData
      Latest = .ConfigUser
    End With

    ConfigChangedOldStatus = Not (Latest.Compare(Me._ConfigOld, True))

    Me._ConfigOld.Copy(Latest)

    If ConfigChangedOldStatus Then
      Dim OldIniFile As New SyncConfig.IniFile
      OldIniFile.Write(Me._SyncData.LocalLastConfigFullname, Me._ConfigOld)
    End If

    Me._didGetSettings = False
    Me._resetSyncConfigChangeStatus = False

  End Sub
#End Region

#Region " Classes "
  ''' <summary>
  ''' Paths, local working file names and server configuration for one sync root. Instances are
  ''' copied for background reads and updated in place through CopyFrom, so holders of the live
  ''' object keep seeing current values.
  ''' </summary>
  Friend Class Data

#Region " Read, Write, Get, Set "
    ' Rootverzeichnis
    ' |_Config.ini            
    ' |_LastConfig.ini
    ' |_Categories.xml
    '
    ' |_User
    '   |_User.txt
    '
    ' |_ListItems  
    '   |_[Liste1]
    '     |_Categories       
    '       |_SyncInfo.ini
    '       |_Categories.xml 
    '     |_Config       
    '       |__Config.ini  
    '       |_["Name"].ini  

    Friend Class Reader
      ''' <summary>
      ''' Builds server data from the root folder: checks the root and Lists folders, loads the list
      ''' catalog, which must name a default list, reads _Config.ini for all lists, picks the user's
      ''' list and its folders, then layers the list's own config and the user's ini on top.
      ''' ConfigFullname ends as the most specific file read. With an empty root folder only the
      ''' empty defaults are returned.
      ''' </summary>
      Friend Shared Function GetServerSettings( _
          ByVal SyncData As SyncHelper.Data, _
          ByVal createIfDoesntExist As Boolean _
        ) As SyncHelper.Data.Server

        Dim ServerData As New SyncHelper.Data.Server(SyncData)
        Dim CatLists As SyncHelper.Data.Server.CategoryLists
        CatLists = ServerData.CatLists
        Dim IniFile As New SyncConfig.IniFile
        Dim CatList As SyncHelper.Data.Server.CategoryList = Nothing
        Dim Filename As String = ""
        Dim userId As String = ""
        Dim Config As SyncConfig
        Dim didsetConfigFullname As Boolean

        If SyncData.Rootfolder.Length > 0 Then
          ' Server-Folder
          CheckFolder(SyncData.Rootfolder, createIfDoesntExist)
          ' Lists-Folder
          CheckFolder(SyncData.ListsFolder, createIfDoesntExist)

          ' Eigenes User-Folder
          If createIfDoesntExist Then
            CheckFolder(SyncData.UserFolder, True)
          End If

          ' Kategorielisten
          CatLists.Load(SyncData.CategoryListsFullname, createIfDoesntExist)
          If CatLists.DefaultList Is Nothing Then
            Throw New SyncWorker.Exceptions.DefListMissingException(Nothing)
          End If

          ' Config für alle Listen, _Config.ini
          Filename = SyncData.ListsFolder & CONFIG_FILE
          If PrideTor.File.Exists(Filename) Then
            IniFile.Read(Filename, ServerData.ConfigDefault, SyncWorker.SyncConfigType.AllLists)
          Else
            ' Without createIfDoesntExist a missing all-lists config is neither read nor written,
            ' and the defaults from the constructor stay.
            If createIfDoesntExist Then
              IniFile.WriteDefault(Filename)
            End If
          End If
          '
          ServerData.ConfigFullname = Filename  ' default

          ' Aktuellen Listeneintrag bestimmen
          userId = SyncData.UserId
          ' A missing user id is logged but not raised; UserList then returns the default list.
          If userId.Length = 0 Then
            Try
              Throw New SyncWorker.Exceptions.UserIdMissingException(Nothing)
            Catch ex As Exception
              PrideTor.Log.WriteMsg(ex)
            End Try
          End If
          ServerData.CurrentList = CatLists.UserList(userId)

          ' Wenn aktuelle Liste nicht vorhanden ist
          If createIfDoesntExist Then
            If Not PrideTor.Directory.Exists(ServerData.ListItemFolder) Then
              ' alle Unterverzeichnisse
              PrideTor.Directory.Create(ServerData.ListItemFolder)
              PrideTor.Directory.Create(ServerData.ListItemCategoriesFolder)
              PrideTor.Directory.Create(ServerData.ListItemConfigFolder)
            Else
              If Not PrideTor.Directory.Exists(ServerData.ListItemCategoriesFolder) Then
                ' Categories-Unterverzeichnis für aktuellen Listeneintrag
                PrideTor.Directory.Create(ServerData.ListItemCategoriesFolder)
              End If
              If Not PrideTor.Directory.Exists(ServerData.ListItemConfigFolder) Then
                PrideTor.Directory.Create(ServerData.ListItemConfigFolder)
              End If
            End If
          End If

          ' Config für aktuelle Liste,    .../_Config.ini
          Filename = ServerData.ListItemConfigFolder & CONFIG_FILE
          ' Read returns True when it read the file, which then becomes ConfigFullname.
          didsetConfigFullname = IniFile.Read(Filename, ServerData.ConfigDefault, SyncWorker.SyncConfigType.CurrentList)
          If didsetConfigFullname Then
            ServerData.ConfigFullname = Filename
          End If

          Config = ServerData.ConfigUser
          ' Config for user,              .../UserId.ini

          didsetConfigFullname = False
          If userId.Length > 0 Then
            Filename = ServerData.ListItemConfigFolder & userId & ".ini"
            didsetConfigFullname = IniFile.Read(Filename, Config, SyncWorker.SyncConfigType.User)
          End If

          ' Without a user ini the user config becomes a copy of the defaults read above.
          If Not didsetConfigFullname Then
            ' ConfigUser = ConfigDefault
            Config.Copy(ServerData.ConfigDefault)
          Else
            ServerData.ConfigFullname = Filename
          End If
          ' Recorded so isReSyncRequired and isExportRequired notice when the user is assigned to
          ' another list.
          Config.LastMasterlistPath = ServerData.ListItemFolder

        End If
        Return ServerData
      End Function

      ''' <summary>
      ''' Ensures a folder exists, creating it only when create is True; failures surface as
      ''' CreateDirectoryException or DirectoryMissingException carrying the folder.
      ''' </summary>
      Private Shared Sub CheckFolder( _
          ByVal Folder As String, _
          ByVal create As Boolean _
        )
        If Not PrideTor.Directory.Exists(Folder) Then
          If create Then
            Try
              PrideTor.Directory.Create(Folder)
            Catch ex As Exception
              Throw New SyncWorker.Exceptions.CreateDirectoryException(Folder, ex)
            End Try
          Else
            Throw New SyncWorker.Exceptions.DirectoryMissingException(Folder, Nothing)
          End If
        End If
      End Sub

      ''' <summary>
      ''' Runs GetServerSettings on a pool thread through a delegate's BeginInvoke. All state is
      ''' Shared, so one read runs at a time across all instances: _Worker marks a running read,
      ''' _Result and _LastException hold its outcome until taken, and _Started feeds the timeout
      ''' check.
      ''' </summary>
      Friend Class AsyncMethod
        Friend Class MethodData
          Friend ReadOnly Data As SyncHelper.Data
          Friend Sub New(ByVal value As SyncHelper.Data)
            Me.Data = value
          End Sub
        End Class

        Friend Class MethodResult
          Friend ReadOnly Data As SyncHelper.Data.Server
          Friend Sub New(ByVal value As SyncHelper.Data.Server)
            Me.Data = value
          End Sub
        End Class

        ''' <summary>
        ''' Each new worker drops any result or failure not yet taken from the previous read and
        ''' starts the timeout clock.
        ''' </summary>
        Friend Sub New(Optional ByVal TimeoutValue As Integer = 180000)
          _TimeoutValue = TimeoutValue

          Interlocked.Exchange(_Result, Nothing)                ' old method result
          Interlocked.Exchange(_LastException, Nothing)         ' old exception
          Interlocked.Exchange(_Started, Now)                   ' for Timeout

        End Sub

        Private Class CallbackData
          Friend ReadOnly ResultRequested As Boolean
          Friend ReadOnly Data As SyncHelper.Data.Reader.AsyncMethod.MethodData
          '
          Friend Sub New( _
              ByVal requestResult As Boolean, _
              ByVal value As SyncHelper.Data.Reader.AsyncMethod.MethodData _
            )
            Me.ResultRequested = requestResult
            Me.Data = value
          End Sub
        End Class

#Region " Declarations "
        Private Delegate Sub MethodCaller(ByVal Data As SyncHelper.Data.Reader.AsyncMethod.MethodData)
        Private Delegate Function FunctionCaller(ByVal Data As SyncHelper.Data.Reader.AsyncMethod.MethodData) As SyncHelper.Data.Reader.AsyncMethod.MethodResult

        Private Shared _Worker As AsyncMethod = Nothing
        Private Shared _Result As Object = Nothing
        Private Shared _LastException As Object = Nothing
        Private Shared _Started As Nullable(Of Date) = Nothing
        Private Shared _TimeoutValue As Integer = 180000 ' 3 minutes

#End Region

#Region " Methods "
#Region " Startup-Methods "
        Private Sub MethodCall(ByVal Data As MethodData)
          Me.Execute(Data)
        End Sub

        Private Function FunctionCall(ByVal Data As MethodData) As MethodResult
          Return Me.Execute(Data)
        End Function

        ''' <summary>
        ''' Reads with createIfDoesntExist False, so a background read never creates server folders,
        ''' and works on the copy passed in, leaving the live data untouched until EndReadAsynchron
        ''' takes the result. On failure the exception is stored and Nothing returned.
        ''' </summary>
        Private Function Execute(ByVal Data As MethodData) As MethodResult
          Dim result As MethodResult = Nothing

          Try
            Dim SyncData As SyncHelper.Data = Data.Data
            SyncData.ServerData = GetServerSettings(SyncData, False)
            '
            result = New MethodResult(SyncData.ServerData)

          Catch ex As Exception
            Interlocked.Exchange(_LastException, ex)

          Finally
            Execute = result

          End Try

        End Function
#End Region

#Region " CallBack "
        ''' <summary>
        ''' Runs on completion: fetches the function result when one was requested, stores it, and
        ''' always clears _Started and _Worker so IsRunning turns False even after a failure.
        ''' </summary>
        Private Sub AsyncMethodCallback(ByVal ar As IAsyncResult)
          Try
            Dim callback As CallbackData
            Dim result As MethodResult = Nothing

            callback = ar.AsyncState
            If callback.ResultRequested Then
              Dim tempresult As System.Runtime.Remoting.Messaging.AsyncResult = ar
              Dim caller As FunctionCaller = tempresult.AsyncDelegate
              result = caller.EndInvoke(ar)
            End If

            Interlocked.Exchange(_Result, result)

          Catch ex As Exception
            Interlocked.Exchange(_LastException, ex)

          Finally
            Interlocked.Exchange(_Started, Nothing)
            Interlocked.Exchange(_Worker, Nothing)

          End Try
        End Sub
#End Region

#End Region

#Region " Invoke "
        Friend Shared Sub Invoke(ByVal requestResult As Boolean, Optional ByVal TimeoutValue As Integer = 180000)
          AsyncMethod.Invoke(Nothing, requestResult, TimeoutValue)
        End Sub

        ''' <summary>
        ''' Starts the read on a pool thread; AsyncMethodCallback takes the result. Refused while a
        ''' read runs: with AsyncRunningException, or with TimeoutException once it has run longer
        ''' than its timeout.
        ''' </summary>
        Friend Shared Sub Invoke(ByVal Data As MethodData, ByVal requestResult As Boolean, ByVal TimeoutValue As Integer)
          ' A read still running past its timeout gives TimeoutException, with "180s" for the
          ' default 180000 ms; otherwise AsyncRunningException.
          If IsRunning Then
            If Timeout Then
              Throw New PrideTor.Exceptions.TimeoutException(CStr(_TimeoutValue \ 1000) & "s")
            End If
            Throw New PrideTor.Exceptions.AsyncRunningException(Nothing)
          End If

          Dim worker As New AsyncMethod(TimeoutValue)
          Interlocked.Exchange(_Worker, worker)
          Dim callback As New CallbackData(requestResult, Data)
          If requestResult Then
            Dim caller As New FunctionCaller(AddressOf worker.FunctionCall)
            caller.BeginInvoke(Data, AddressOf worker.AsyncMethodCallback, callback)
          Else
            Dim caller As New MethodCaller(AddressOf worker.MethodCall)
            caller.BeginInvoke(Data, AddressOf worker.AsyncMethodCallback, callback)
          End If
        End Sub

#End Region

#Region " Result "
        ''' <summary>
        ''' Takes the stored result and clears it, so each result is handed out once; Nothing while
        ''' running or when none is waiting.
        ''' </summary>
        Friend Shared Function Result() As MethodResult
          Return Interlocked.Exchange(_Result, Nothing)
        End Function
#End Region

#Region " Shared Properties "
        Friend Shared ReadOnly Property IsRunning() As Boolean
          Get
            Return Not _Worker Is Nothing
          End Get
        End Property

        Friend Shared ReadOnly Property LastException() As Exception
          Get
            Return _LastException
          End Get
        End Property

        ''' <summary>
        ''' Takes and clears the stored failure and rethrows it wrapped, keeping the original as
        ''' inner exception.
        ''' </summary>
        Friend Shared Sub ThrowLastException()
          ' Stürzt ab
          ' only if fell into catch of exception

          Dim e As Exception
          e = Interlocked.Exchange(_LastException, Nothing)
          If Not e Is Nothing Then
            Throw New Exception(e.Message, e)
          End If

        End Sub

        ''' <summary>
        ''' True once the running read has taken at least _TimeoutValue milliseconds; False when no
        ''' read has started. The setter ignores its value and restarts the clock.
        ''' </summary>
        Friend Shared Property Timeout() As Boolean
          Get
            If _Started.HasValue Then
              Dim Now As Date = Date.Now
              Dim Determined As System.TimeSpan = Now.Subtract(_Started)

              If Determined.TotalMilliseconds >= _TimeoutValue Then
                Return True
              End If
            End If

            Return False

          End Get
          Set(ByVal value As Boolean)
            Interlocked.Exchange(_Started, Date.Now)  ' for Timeout

          End Set
        End Property

#End Region

      End Class

    End Class

    ''' <summary>
    ''' Server-side configuration and paths for the list this user belongs to, as built by
    ''' Reader.GetServerSettings.
    ''' </summary>
    Friend Class Server
      Private _Parent As SyncHelper.Data
#Region " Storage Lists "
      Private _CatLists As New SyncHelper.Data.Server.CategoryLists
#End Region

#Region " Read once, write when new change occurs "
      ' Default - Config for Lists
      Private _ConfigDefault As SyncConfig
      ' Config for all Users
      Private _ConfigUser As SyncConfig
      ' Full Config-Filename for Default or User
      Private _ConfigFullname As String = ""

      ' Current List
      Private _CurrentList As SyncHelper.Data.Server.CategoryList = Nothing
      Private _CurrentListDescription As String = ""
      Private _CurrentListFullname As String = ""   ' Categories-full-file-name
      Private _CurrentListName As String = ""

      ' Current Listitem - Folders
      Private _ListItemCategoriesFolder As String = ""
      Private _ListItemConfigFolder As String = ""
      Private _ListItemFolder As String = ""

      ' Current Listitem - Files-SyncInfo
      Private _ServerSyncInfo As New SyncInfo
      Private _SyncInfoFullname As String = ""
#End Region

#Region " Read, Write, Get, Set "

      ''' <summary>
      ''' The sync data the server data was read for.
      ''' </summary>
      Friend ReadOnly Property Parent() As SyncHelper.Data
        Get
          Return Me._Parent
        End Get
      End Property

      Friend ReadOnly Property CatLists() As SyncHelper.Data.Server.CategoryLists
        Get
          Return Me._CatLists
        End Get
      End Property

      Friend ReadOnly Property ConfigDefault() As SyncConfig
        Get
          Return Me._ConfigDefault
        End Get
      End Property

      Friend ReadOnly Property ConfigUser() As SyncConfig
        Get
          Return Me._ConfigUser
        End Get
      End Property

      Friend Property ConfigFullname() As String
        Get
          Return Me._ConfigFullname
        End Get
        Set(ByVal value As String)
          Me._ConfigFullname = value
        End Set
      End Property

      Friend Property CurrentList() As SyncHelper.Data.Server.CategoryList
        Get
          Return Me._CurrentList
        End Get
        Set(ByVal value As SyncHelper.Data.Server.CategoryList)
          ' Setting a list derives its folders and files from the parent's ListsFolder: list name
          ' Team under L\ gives L\Team\, L\Team\Categories\Categories.xml and
          ' L\Team\Categories\SyncInfo.ini. Nothing clears them all.
          Me._CurrentList = value

          If Not Me._CurrentList Is Nothing Then
            Me._CurrentListName = Me._CurrentList.Name
            Me._CurrentListDescription = Me._CurrentList.Description

            Me._ListItemFolder = Me._Parent.ListsFolder & Me._CurrentListName & "\"
            Me._ListItemCategoriesFolder = Me._ListItemFolder & "Categories\"
            Me._ListItemConfigFolder = Me._ListItemFolder & "Config\"
            Me._CurrentListFullname = Me._ListItemCategoriesFolder & CATEGORIES_FILENAME
            Me._SyncInfoFullname = Me._ListItemCategoriesFolder & SYNCINFO_FILENAME

          Else
            Me._CurrentListName = ""
            Me._CurrentListDescription = ""

            Me._ListItemFolder = ""
            Me._ListItemCategoriesFolder = ""
            Me._ListItemConfigFolder = ""
            Me._CurrentListFullname = ""
            Me._SyncInfoFullname = ""

          End If
        End Set
      End Property

      Friend ReadOnly Property CurrentListDescription() As String
        Get
          Return Me._CurrentListDescription
        End Get
      End Property

      Friend ReadOnly Property CurrentListFullname() As String
        Get
          Return Me._CurrentListFullname
        End Get
      End Property

      Friend ReadOnly Property CurrentListName() As String
        Get
          Return Me._CurrentListName
        End Get
      End Property

      Friend ReadOnly Property ListItemCategoriesFolder() As String
        Get
          Return Me._ListItemCategoriesFolder
        End Get
      End Property

      Friend ReadOnly Property ListItemConfigFolder() As String
        Get
          Return Me._ListItemConfigFolder
        End Get
      End Property

      Friend ReadOnly Property ListItemFolder() As String
        Get
          Return Me._ListItemFolder
        End Get
      End Property

      Friend ReadOnly Property ServerSyncInfo() As SyncInfo
        Get
          Return Me._ServerSyncInfo
        End Get
      End Property

      Friend ReadOnly Property SyncInfoFullname() As String
        Get
          Return Me._SyncInfoFullname
        End Get
      End Property

      ''' <summary>
      ''' Copies values into this instance's existing objects; the current list is copied only when
      ''' the source has one, otherwise the previous one stays.
      ''' </summary>
      Friend Sub Copy(ByVal copyFromThis As SyncHelper.Data.Server)
        Dim from As SyncHelper.Data.Server = copyFromThis
        '
        Me.CatLists.Copy(from.CatLists)
        Me.ConfigDefault.Copy(from.ConfigDefault)
        Me.ConfigFullname = from.ConfigFullname
        Me.ConfigUser.Copy(from.ConfigUser)
        If Not from.CurrentList Is Nothing Then
          Me._CurrentList = New SyncHelper.Data.Server.CategoryList
          Me._CurrentList.Copy(from.CurrentList)
        End If
        Me._CurrentListDescription = from.CurrentListDescription
        Me._CurrentListFullname = from.CurrentListFullname
        Me._CurrentListName = from.CurrentListName
        '
        Me._ListItemCategoriesFolder = from.ListItemCategoriesFolder
        Me._ListItemConfigFolder = from.ListItemConfigFolder
        Me._ListItemFolder = from.ListItemFolder
        '
        Me._ServerSyncInfo.Copy(from.ServerSyncInfo)
        Me._SyncInfoFullname = from.SyncInfoFullname
        '
        from = Nothing

      End Sub
#End Region

#Region " Ctor "
      ''' <summary>
      ''' Both configs exist from construction, so the reader and Copy can fill them in place.
      ''' </summary>
      Friend Sub New(ByVal ParentValue As SyncHelper.Data)
        Me._Parent = ParentValue
        Me._ConfigDefault = New SyncConfig(SyncWorker.SyncConfigType.AllLists)
        Me._ConfigUser = New SyncConfig(SyncWorker.SyncConfigType.User)
      End Sub
#End Region

#Region " Subclass CategoryLists "
      ''' <summary>
      ''' Catalog of category lists from CategoryLists.xml: each list has a name, a description and
      ''' member user ids, and one list is named as default.
      ''' </summary>
      Friend Class CategoryLists
#Region " Constants "
        Private Const ROOT_NAME As String = "lists"
        Private Const ROOT_USERS As String = "users"

        Private Const NODE_DEF_LIST As String = "default_list"
        Private Const NODE_LIST As String = "list"
        Private Const NODE_NAME As String = "name"
        Private Const NODE_DESC As String = "description"
        Private Const NODE_USER As String = "user"
#End Region

#Region " Storage List "
        Private _List As New Collection
        Private _DefaultListName As String = ""
#End Region

#Region " Methods "
#Region " Read, Write, Get, Set "
        Friend ReadOnly Property DefaultList() As SyncHelper.Data.Server.CategoryList
          Get
            Return Me.Item(Me._DefaultListName)
          End Get
        End Property

        ''' <summary>
        ''' Returns the first list, in catalog order, whose members include the user, or the default
        ''' list when none does or the id is empty.
        ''' </summary>
        Default Friend ReadOnly Property UserList(ByVal UserId As String) As SyncHelper.Data.Server.CategoryList
          Get
            If Not UserId Is Nothing AndAlso UserId.Length > 0 Then
              Dim CatList As SyncHelper.Data.Server.CategoryList
              Dim i As Integer

              For i = 1 To Me._List.Count
                CatList = Me._List(i)
                If CatList.Contains(UserId) Then
                  Return CatList
                End If
              Next i
            End If
            '
            Return Me.DefaultList
            '
          End Get
        End Property

        Friend ReadOnly Property Count() As Integer
          Get
            Return Me._List.Count
          End Get
        End Property

        Friend ReadOnly Property Item(ByVal index As Integer) As SyncHelper.Data.Server.CategoryList
          Get
            ' Returns Nothing for an index past the end, such as 4 in a catalog of 3.
            If Not (Me._List.Count < index) Then
              Return Me._List(index)
            Else
              Return Nothing
            End If
          End Get
        End Property

        Friend ReadOnly Property Item(ByVal key As String) As SyncHelper.Data.Server.CategoryList
          Get
            If Me._List.Contains(key) Then
              Return Me._List(key)
            Else
              Return Nothing
            End If
          End Get
        End Property

        ''' <summary>
        ''' Adds copies of every source list; lists already here are kept, and a name already
        ''' present is not added again.
        ''' </summary>
        Friend Sub Copy(ByVal copyFromThis As SyncHelper.Data.Server.CategoryLists)
          Dim CatList As SyncHelper.Data.Server.CategoryList
          Dim i As Integer
          Dim from As SyncHelper.Data.Server.CategoryLists = copyFromThis
          '
          Me._DefaultListName = from._DefaultListName
          For i = 1 To copyFromThis.Count
            CatList = New SyncHelper.Data.Server.CategoryList
            CatList.Copy(from.Item(i))
            Me.Append(CatList)
          Next i
          '
          from = Nothing
        End Sub

        ''' <summary>
        ''' Replaces the catalog from the file; an empty path leaves it unchanged. A missing file is
        ''' created with a default catalog when allowed, otherwise CatalogMissingException is
        ''' raised.
        ''' </summary>
        Friend Sub Load( _
            ByVal CategoryListsFullname As String, _
            ByVal CreateDefaultIfDoesNotExist As Boolean _
          )
          Dim CatList As SyncHelper.Data.Server.CategoryList

          Dim CatLists As PrideTorTask.File = Nothing
          Dim xml As String = ""

          Dim doc As XmlDocument
          ' Structure Helper
          Dim elem As XmlElement
          Dim sition As XmlElement
          Dim userrole As XmlElement
          '
          Dim i As Integer
          Dim rootlistsNode As XmlNode
          Dim lists As XmlNodeList
          Dim userNode As XmlNode
          Dim users As XmlNodeList
          Dim usersNode As XmlNode
          Dim userList As XmlNodeList
          Dim j As Integer
          Dim k As Integer
          Dim sitionName As String = ""

          If Not CategoryListsFullname Is Nothing AndAlso CategoryListsFullname.Length <> 0 Then
            Me._List = New Collection  ' dont clear, because more instances are using this list
            Me._DefaultListName = ""
            '
            If PrideTor.File.Exists(CategoryListsFullname) Then
              CatLists = New PrideTorTask.File( _
                CategoryListsFullname, _
                3, 1000, 3000)
              ' Async lesend
              doc = Me.GetXmlDocument(CatLists)
            Else
              If CreateDefaultIfDoesNotExist Then
                doc = Me.CreateXmlDocument()
                ' xml.Declaration = <?xml version="1.0" encoding="unicode" standalone="no"?>
                xml = doc.InnerXml
                ' Erzeugen und speichern
                CatLists = New PrideTorTask.File( _
                  CategoryListsFullname, _
                  3, 1000, 3000)
                CatLists.Write(xml, False)
              Else
                Throw New SyncWorker.Exceptions.CatalogMissingException( _
                  CategoryListsFullname, Nothing)
              End If
            End If
            '
            If Not doc Is Nothing Then
              rootlistsNode = Me.GetRootNode(doc.ChildNodes, ROOT_NAME)
              If rootlistsNode Is Nothing Then
                Throw New System.NullReferenceException()
              End If
              lists = rootlistsNode.ChildNodes
              '
              For i = 0 To lists.Count - 1
                elem = lists.Item(i)
                '
                sitionName = elem.Name.ToLower
                ' Element names are compared lowercased; a list without a name is dropped, and a
                ' later list whose name is already present is ignored by Append.
                Select Case sitionName

                  Case Is = NODE_DEF_LIST
                    Me._DefaultListName = elem.InnerText

                  Case Is = NODE_LIST
                    ' fllen der Liste
                    CatList = New SyncHelper.Data.Server.CategoryList
                    userNode = elem
                    users = userNode.ChildNodes
                    '
                    For j = 0 To users.Count - 1
                      sition = users.Item(j)
                      sitionName = sition.Name.ToLower
                      '
                      Select Case sitionName
                        Case Is = NODE_NAME
                          CatList.Name = sition.InnerText

                        Case Is = NODE_DESC
                          CatList.Description = sition.InnerText

                        Case Is = ROOT_USERS
                          ' fllen der Users der Liste
                          usersNode = sition
                          userList = usersNode.ChildNodes
                          For k = 0 To userList.Count - 1
                            userrole = userList.Item(k)
                            CatList.AppendUser(userrole.InnerText)
                          Next k

                      End Select
                    Next j
                    If Not CatList.Name Is Nothing AndAlso CatList.Name.Length > 0 Then
                      Me.Append(CatList)
                    End If

                End Select
              Next i

              ' Hlfssicherung
              sitionName = Me._DefaultListName.ToLower
              ' Marks the list whose name matches the default name, ignoring case.
              For j = 1 To Me._List.Count
                CatList = Me._List(j)
                If sitionName = CatList.Name.ToLower Then
                  CatList.IsDefault = True
                  Exit For
                End If
              Next j
            End If ' Doc exists 


          End If
        End Sub

        ''' <summary>
        ''' Uses the list name as Collection key, so the first list of a name wins.
        ''' </summary>
        Private Sub Append(ByVal Child As SyncHelper.Data.Server.CategoryList)
          If Not Me._List.Contains(Child.Name) Then
            Me._List.Add(Child, Child.Name)
          End If
        End Sub

        ' Create the xml-String:
        ' doc = <?xml version="1.0" encoding="unicode" standalone="no"?>
        ' doc += <lists>
        ' <default_list><![CDATA[Default]]></default_list>
        ' <list>
        ' doc + <name><![CDATA[Default]]></name>
        '    + <description></description>
        ' </lists>
        Private Function CreateXmlDocument( _
            Optional ByRef RootNode As XmlNode = Nothing _
          ) As XmlDocument

          ' Default catalog: default list Default, and one list named Default with an empty
          ' description and no users.
          Dim XmlDoc As XmlDocument = New XmlDocument
          Dim XmlChildDefList As XmlElement
          Dim XmlChildList As XmlElement
          Dim Element As XmlElement
          Dim Data As XmlCDataSection
          '
          XmlDoc.AppendChild(XmlDoc.CreateXmlDeclaration("1.0", "unicode", Nothing))
          '
          RootNode = XmlDoc.CreateElement(ROOT_NAME)
          XmlDoc.AppendChild(RootNode)
          '
          XmlChildDefList = XmlDoc.CreateElement(NODE_DEF_LIST)
          Data = XmlDoc.CreateCDataSection("Default")
          XmlChildDefList.AppendChild(Data)
          RootNode.AppendChild(XmlChildDefList)
          '
          XmlChildList = XmlDoc.CreateElement(NODE_LIST)

          Element = XmlDoc.CreateElement(NODE_NAME)
          Data = XmlDoc.CreateCDataSection("Default")
          Element.AppendChild(Data)
          XmlChildList.AppendChild(Element)

          Element = XmlDoc.CreateElement(NODE_DESC)
          Data = XmlDoc.CreateCDataSection("")
          Element.AppendChild(Data)
          XmlChildList.AppendChild(Element)

          RootNode.AppendChild(XmlChildList)
          '
          Return XmlDoc

        End Function

        Private Function GetXmlDocument(ByVal File As PrideTorTask.File) As XmlDocument
          Dim doc As XmlDocument = Nothing
          Dim xml As String

          If Not File Is Nothing Then
            xml = File.Read(True)
            If xml.Length > 0 Then
              doc = New XmlDocument
              doc.LoadXml(xml)
            End If
          End If

          Return doc

        End Function

        Private Function GetRootNode( _
            ByVal Childs As XmlNodeList, _
            ByVal NodesName As String _
          ) As XmlNode

          Dim Node As XmlNode = Nothing
          Dim i As Integer

          If Not Childs Is Nothing Then
            For i = 0 To Childs.Count - 1
              Node = Childs.Item(i)
              If Node.Name.ToLower = NodesName Then
                Return Node
              End If
            Next i
          End If

          Return Nothing

        End Function

#End Region
#End Region
      End Class
#End Region

#Region " Subclass CategoryLists.CategoryList "
      ''' <summary>
      ''' One catalog entry; user ids are stored keyed by themselves, so duplicates are ignored.
      ''' </summary>
      Friend Class CategoryList
        Friend Name As String
        Friend Description As String = ""
        Friend IsDefault As Boolean

        Private _List As New Collection

        Friend Sub AppendUser(ByVal UserId As String)
          '
          If Not Me._List.Contains(UserId) Then
            Me._List.Add(UserId, UserId)
          End If
          '

        End Sub

        Friend Sub Copy(ByVal copyFromThis As SyncHelper.Data.Server.CategoryList)
          Dim from As SyncHelper.Data.Server.CategoryList = copyFromThis
          '
          Dim i As Integer
          For i = 1 To from._List.Count
            Me.AppendUser(from._List.Item(i))
          Next i
          '
          Me.Name = from.Name
          Me.Description = from.Description
          Me.IsDefault = from.IsDefault
          '
          from = Nothing
        End Sub

        Friend ReadOnly Property CountUsers() As Integer
          Get
            Return Me._List.Count
          End Get
        End Property

        ''' <summary>
        ''' Default property: CatList(userId) tells whether the user belongs to this list.
        ''' </summary>
        Default Friend ReadOnly Property Contains(ByVal key As String) As Boolean
          Get
            Return Me._List.Contains(key)
          End Get
        End Property

      End Class
#End Region

    End Class

#End Region

#Region " Declarations "
    ' Default Rootverzeichnis (ListsFolder)
    Private Const CATEGORIES_FILENAME As String = "Categories.xml"
    Private Const CATEGORY_LISTS_FILENAME As String = "CategoryLists.xml"
    Private Const CONFIG_FILE As String = "_Config.ini"
    Private Const FIND_CATEGORIES_FILENAMES As String = "Categories*.xml"
    Private Const FIND_EXPORT_FILENAMES As String = "Export*.xml"
    Private Const LAST_CONFIG_FILE As String = "LastConfig.ini"
    Private Const LOCAL_EXPORT_FILENAME As String = "Export.xml"
    Private Const LOGON_FILENAME As String = "User.txt"
    Private Const SYNCINFO_FILENAME As String = "SyncInfo.ini"
#End Region

#Region " Default Config-Filename Together With Path "
    ' read / write
    ' LastConfig.ini always at local user appdata if synchro lost
    Private _ServerData As SyncHelper.Data.Server = Nothing

#End Region

#Region " Read, write Rootfolder "
    Private _RootFolder As String = ""
#End Region

#Region " Read, write, fixed by folder: ListsFolder "

    ' Store this path in Config-Data
    Private _ListsFolder As String = ""
    Private _CategoryListsFullname As String = ""
#End Region

#Region " Read, write User "
    Private _UserFolder As String = ""
    Private _ServerLogonFullname As String = ""
#End Region

#Region " Read, write by settings "
    ''' <summary>
    ''' Clamped to 1 to 10 by their setters; the constructor starts them at 1 and 10.
    ''' </summary>
    Private _WaitForLockedDataMin As Integer
    Private _WaitForLockedDataMax As Integer
#End Region

#Region " Read, write - used only to get user's list, categories of this list and sync info "
    Private _UserId As String = ""
#End Region

#Region " Read, write - Working-Files "
    Private _LocalImportFullname As String = ""
    Private _LocalImportFilename As String = ""
    Private _FindLocalExportFilenames As String = ""
    Private _FindLocalImportFilenames As String = ""
#End Region

#Region " Read, write - Local "
    Private _LocalUserPath As String = ""
    Private _LocalDownloadPath As String = ""
    Private _LocalErrorFilesPath As String = ""
    Private _LocalExportFilename As String = ""
    Private _LocalExportFullname As String = "" ' Upload-Entry at RootFolder
    Private _LocalSyncInfoFullname As String = ""
    Private _LocalLastConfigFullname As String = ""
#End Region

#Region " Writable internal states "
    ' readonly Sync config
    Private _ConfigOld As SyncConfig
    ' readonly, if no informations do not exist
    Private _ClientSyncInfo As SyncInfo

#End Region

#Region " Read, Write, External Get, Set "

    Friend ReadOnly Property CategoryListsFullname() As String
      Get
        Return Me._CategoryListsFullname
      End Get
    End Property

    Friend ReadOnly Property ClientSyncInfo() As SyncInfo
      Get
        Return Me._ClientSyncInfo
      End Get
    End Property

    Friend ReadOnly Property ConfigOld() As SyncConfig
      Get
        Return Me._ConfigOld
      End Get
    End Property

    Friend ReadOnly Property FindLocalExportFilenames() As String
      Get
        Return Me._FindLocalExportFilenames
      End Get
    End Property

    Friend ReadOnly Property FindLocalImportFilenames() As String
      Get
        Return Me._FindLocalImportFilenames
      End Get
    End Property

    Friend ReadOnly Property ListsFolder() As String
      Get
        Return Me._ListsFolder
      End Get
    End Property

    Friend ReadOnly Property LocalDownloadPath() As String
      Get
        Return Me._LocalDownloadPath
      End Get
    End Property

    Friend ReadOnly Property LocalErrorFilesPath() As String
      Get
        Return Me._LocalErrorFilesPath
      End Get
    End Property

    Friend ReadOnly Property LocalExportFilename() As String
      Get
        Return Me._LocalExportFilename
      End Get
    End Property

    Friend ReadOnly Property LocalExportFullname() As String
      Get
        Return Me._LocalExportFullname
      End Get
    End Property


    Friend ReadOnly Property LocalImportFilename() As String
      Get
        Return Me._LocalImportFilename
      End Get
    End Property

    Friend ReadOnly Property LocalImportFullname() As String
      Get
        Return Me._LocalImportFullname
      End Get
    End Property


    Friend ReadOnly Property LocalLastConfigFullname() As String
      Get
        Return Me._LocalLastConfigFullname
      End Get
    End Property

    Friend ReadOnly Property LocalSyncInfoFullname() As String
      Get
        Return Me._LocalSyncInfoFullname
      End Get
    End Property

    Friend ReadOnly Property LocalUserPath() As String
      Get
        Return Me._LocalUserPath
      End Get
    End Property

    ''' <summary>
    ''' Setting the root derives the Lists folder, catalog file, User folder and logon file; root R\
    ''' gives R\Lists\CategoryLists.xml and R\User\User.txt. An empty root clears them all.
    ''' </summary>
    Friend Property Rootfolder() As String
      Get
        Return Me._RootFolder
      End Get
      Set(ByVal value As String)
        Me._RootFolder = value
        If Me._RootFolder.Length > 0 Then
          PrideTor.Directory.QualifyPath(Me._RootFolder)

          Me._ListsFolder = Me._RootFolder & "Lists\"
          Me._CategoryListsFullname = Me._ListsFolder & CATEGORY_LISTS_FILENAME
          '
          Me._UserFolder = Me._RootFolder & "User\"
          Me._ServerLogonFullname = Me._UserFolder & LOGON_FILENAME
        Else
          Me._ListsFolder = ""
          Me._CategoryListsFullname = ""
          '
          Me._UserFolder = ""
          Me._ServerLogonFullname = ""
        End If
      End Set
    End Property

    Friend Property ServerData() As SyncHelper.Data.Server
      Get
        Return Me._ServerData
      End Get
      Set(ByVal value As SyncHelper.Data.Server)
        Me._ServerData = value
      End Set
    End Property

    Friend ReadOnly Property ServerLogonFullname() As String
      Get
        Return Me._ServerLogonFullname
      End Get
    End Property

    Friend ReadOnly Property UserFolder() As String
      Get
        Return Me._UserFolder
      End Get
    End Property

    Friend Property UserId() As String
      Get
        Return Me._UserId
      End Get
      Set(ByVal value As String)
        ' Nothing is ignored; a set id is also passed on to ClientSyncInfo.
        If Not value Is Nothing Then
          Me._UserId = value
          ' Recieve permissions
          Me.ClientSyncInfo.User = Me._UserId

        End If
      End Set
    End Property

    Friend Property WaitForLockedDataMin() As Integer
      Get
        Return Me._WaitForLockedDataMin
      End Get
      Set(ByVal value As Integer)
        ' Out-of-range values are clamped: 0 gives 1 and 15 gives 10.
        Select Case value
          Case Is < 1
            Me._WaitForLockedDataMin = 1
          Case Is > 10
            Me._WaitForLockedDataMin = 10
          Case Else
            Me._WaitForLockedDataMin = value
        End Select
      End Set
    End Property

    Friend Property WaitForLockedDataMax() As Integer
      Get
        Return Me._WaitForLockedDataMax
      End Get
      Set(ByVal value As Integer)
        Select Case value
          Case Is < 1
            Me._WaitForLockedDataMax = 1
          Case Is > 10
            Me._WaitForLockedDataMax = 10
          Case Else
            Me._WaitForLockedDataMax = value
        End Select
      End Set
    End Property

#End Region

#Region " Internals "
    ''' <summary>
    ''' Reads server settings on the calling thread and replaces ServerData; exceptions from the
    ''' reader reach the caller.
    ''' </summary>
    Friend Sub ReadSynchron(ByVal createIfDoesntExist As Boolean)
      Dim data As SyncHelper.Data.Server = SyncHelper.Data.Reader.GetServerSettings(Me, createIfDoesntExist)
      '
      If Not data Is Nothing Then
        Me._ServerData = data
      End If
    End Sub

    ''' <summary>
    ''' Starts a background read on a copy so the read cannot disturb this object; Invoke throws
    ''' while a read is running, which is why the timer checks IsRunning before calling.
    ''' </summary>
    Friend Sub ReadAsynchron()
      Dim SyncData As SyncHelper.Data = Me.Copy

      Dim d As New SyncHelper.Data.Reader.AsyncMethod.MethodData(SyncData)
      ' > AsyncMethodCallback - - >
      ' > Execute()
      SyncHelper.Data.Reader.AsyncMethod.Invoke(d, True, 180000)
    End Sub

    Friend Function EndReadAsynchron() As Boolean
      Dim methodResult As SyncHelper.Data.Reader.AsyncMethod.MethodResult
      Dim SyncData As SyncHelper.Data.Server = Nothing

      methodResult = SyncHelper.Data.Reader.AsyncMethod.Result()
      If Not methodResult Is Nothing Then
        SyncData = methodResult.Data
      End If

      ' A read made for another root folder, before switchDb chose this one, is not taken.
      If Not SyncData Is Nothing AndAlso SyncData.Parent.Rootfolder = Me.Rootfolder Then
        Me._ServerData = SyncData
        Return True
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' New instance filled through CopyFrom.
    ''' </summary>
    Friend Function Copy() As SyncHelper.Data
      Dim clone As New Data

      clone.CopyFrom(Me)

      Return clone

    End Function

    ''' <summary>
    ''' Copies field by field; ConfigOld, ClientSyncInfo and ServerData are copied into the existing
    ''' objects, so references handed out earlier, such as SyncHelper's _ConfigOld, stay valid.
    ''' </summary>
    Friend Sub CopyFrom(ByVal copyFromThis As SyncHelper.Data)
      Dim from As SyncHelper.Data = copyFromThis
      '
      Me._CategoryListsFullname = from.CategoryListsFullname
      '
      Me.ClientSyncInfo.Copy(from.ClientSyncInfo)
      Me.ConfigOld.Copy(from.ConfigOld)
      Me._FindLocalExportFilenames = from.FindLocalExportFilenames
      Me._FindLocalImportFilenames = from.FindLocalImportFilenames
      Me._ListsFolder = from.ListsFolder
      Me._LocalDownloadPath = from.LocalDownloadPath
      Me._LocalErrorFilesPath = from.LocalErrorFilesPath
      Me._LocalExportFilename = from.LocalExportFilename
      Me._LocalExportFullname = from.LocalExportFullname
      Me._LocalImportFilename = from.LocalImportFilename
      Me._LocalImportFullname = from.LocalImportFullname
      Me._LocalLastConfigFullname = from.LocalLastConfigFullname
      Me._LocalSyncInfoFullname = from.LocalSyncInfoFullname
      Me._LocalUserPath = from.LocalUserPath
      Me._RootFolder = from.Rootfolder
      Me._ServerData.Copy(from.ServerData)
      Me._ServerLogonFullname = from.ServerLogonFullname
      Me._UserFolder = from.UserFolder
      Me._UserId = from.UserId
      Me._WaitForLockedDataMin = from.WaitForLockedDataMin
      Me._WaitForLockedDataMax = from.WaitForLockedDataMax
      '
      from = Nothing
    End Sub

#End Region

#Region " Ctor "
    ''' <summary>
    ''' Local working paths hang off the user's application data folder: downloads in temp\ and
    ''' failed imports in temp\invalid\. Import and export share the file name Export.xml, while
    ''' downloaded files are found by Categories*.xml.
    ''' </summary>
    Friend Sub New()

      Me._ServerData = New SyncHelper.Data.Server(Me)

      Me._ConfigOld = New SyncConfig(SyncWorker.SyncConfigType.SyncConfigLastConfig)
      Me._ClientSyncInfo = New SyncInfo
      '
      Me._LocalUserPath = PrideTor.Folder.GetFolderUserAppData
      Me._LocalDownloadPath = Me._LocalUserPath & "temp\"

      Me._LocalErrorFilesPath = Me._LocalDownloadPath & "invalid\"

      Me._LocalExportFilename = LOCAL_EXPORT_FILENAME
      Me._LocalExportFullname = Me._LocalDownloadPath & LOCAL_EXPORT_FILENAME
      Me._FindLocalExportFilenames = FIND_EXPORT_FILENAMES

      Me._LocalImportFilename = LOCAL_EXPORT_FILENAME
      Me._LocalImportFullname = Me._LocalDownloadPath & LOCAL_EXPORT_FILENAME
      Me._FindLocalImportFilenames = FIND_CATEGORIES_FILENAMES

      Me._LocalSyncInfoFullname = Me._LocalUserPath & SYNCINFO_FILENAME
      Me._LocalLastConfigFullname = Me._LocalUserPath & LAST_CONFIG_FILE
      '
      Me._WaitForLockedDataMin = 1
      Me._WaitForLockedDataMax = 10

    End Sub
#End Region

  End Class

#End Region
  End Class
