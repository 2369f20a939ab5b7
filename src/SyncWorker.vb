Imports System.IO
Imports System.Xml
Imports System.Threading

''' <summary>
''' Transfer engine of the shared category lists. SyncHelper writes the local changes as
''' temp\Export*.xml and starts a pass with Invoke; the pass runs on a worker thread, merges the
''' changes into the server list of the user's list under a lock, keeps SyncInfo.ini on the server
''' and locally, and hands a newer server list back as temp\Categories [n].xml, as far as the sync
''' direction allows.
''' </summary>
Friend Class SyncWorker

#Region " Enums "
  Friend Enum SyncState
    Off = 0
    IsOn = 1
    Waiting = 2
    Running = 3
    Halted = 4
    ''' <summary>
    ''' Set for a moment when a pass has ended, before the helper waits again.
    ''' </summary>
    Complete = 5
  End Enum

  ''' <summary>
  ''' Stored as numbers in the config files. isReSyncRequired compares the values with >, so the
  ''' order must stay as it is.
  ''' </summary>
  Friend Enum SyncDirection
    None = 0
    Both = 1
    ' Only to the server
    Export = 2
    ' Only from the server
    Import = 3
  End Enum

  ''' <summary>
  ''' Values are seconds.
  ''' </summary>
  Friend Enum SyncInterval
    SyncRealTime = 0
    Sync1m = 60
    Sync2m = 120
    Sync5m = 300
    Sync10m = 600
    Sync20m = 1200
    Sync30m = 1800
    Sync60m = 3600
  End Enum

  Friend Enum SyncConfigType
    AllLists = 0
    CurrentList = 1
    User = 2
    SyncConfigLastConfig = 3
  End Enum
#End Region

#Region " XML-Tags, -Attributes "
  Private Const ROOT_NAME As String = "root"
  Private Const ROOT_CATEGORIES As String = "categories"
  Private Const NODE_NAME As String = "category"
  Private Const ROOT_CATEGORYGROUPS As String = "groups"
  Private Const NODE_GROUP As String = "group"

  Private Const KEY_NAME As String = "name"
  Private Const KEY_COLOR As String = "color"
  Private Const KEY_ACTION As String = "cmaction"

  Private Const ActionAdd As String = "add"
  Private Const ActionEdit As String = "edit"
  Private Const ActionDeleted As String = "del"

  Private Const DOWNLOAD_FILENAME As String = "Categories"
  Private Const DOWNLOAD_EXTENSION As String = ".xml"
  Private Const LOCK_ATTEMPTS As Integer = 3
#End Region

#Region " Invoke "
  ''' <summary>
  ''' Starts a pass on the given copy of the sync data. The result tells whether a server list was
  ''' downloaded; failures surface through AsyncMethod.ThrowLastException.
  ''' </summary>
  Friend Shared Sub Invoke(ByVal data As SyncHelper.Data)
    AsyncMethod.Invoke(New AsyncMethod.MethodData(data), True, 180000)
  End Sub
#End Region

#Region " Transfer "
  ''' <summary>
  ''' One pass, on the worker thread. Export files are merged only with Both or Export and dropped
  ''' with Import; a server list whose GUID differs from the local SyncInfo.ini is downloaded only
  ''' with Both or Import. Returns True when a file was downloaded.
  ''' </summary>
  Private Shared Function Transfer(ByVal data As SyncHelper.Data) As Boolean
    Dim server As SyncHelper.Data.Server = data.ServerData
    Dim direction As SyncDirection = server.ConfigUser.SyncDirection
    Dim doExport As Boolean = (direction = SyncDirection.Both OrElse direction = SyncDirection.Export)
    Dim doImport As Boolean = (direction = SyncDirection.Both OrElse direction = SyncDirection.Import)
    Dim exportFiles As List(Of WorkerFile)
    Dim merged As New List(Of WorkerFile)
    Dim locker As PrideTor.FileLocker
    Dim content As String
    Dim changed As Boolean
    Dim downloaded As Boolean

    If direction = SyncDirection.None OrElse server.CurrentListFullname.Length = 0 Then
      Return False
    End If

    exportFiles = GetExportFiles(data)
    If Not doExport Then
      ' Import only: local changes are never sent, so they are dropped here.
      For Each f As WorkerFile In exportFiles
        f.File.Delete()
      Next
      exportFiles.Clear()
    End If

    ' Nothing to send and nothing to fetch: the server list is not even locked.
    If exportFiles.Count = 0 Then
      If Not doImport OrElse Not PrideTor.File.Exists(server.CurrentListFullname) Then
        Return False
      End If
    End If

    locker = LockServerList(data)
    Try
      content = locker.Read()
      server.ServerSyncInfo.Read(server.SyncInfoFullname)

      If exportFiles.Count > 0 Then
        content = Merge(content, exportFiles, merged, changed, data)
        ' Only a list that really changed is written and gets a new version, so exports that
        ' repeat what the server has (a full export sends every public category) start no
        ' download at the clients.
        If changed Then
          locker.Write(content, False)
          SetNewVersion(server.ServerSyncInfo, data.UserId)
          server.ServerSyncInfo.Write(server.SyncInfoFullname)
        End If
        For Each f As WorkerFile In merged
          f.File.Delete()
        Next

      ElseIf Not server.ServerSyncInfo.Exists AndAlso content.Length > 0 Then
        ' A list put on the server without SyncInfo.ini gets one, so every client takes it once.
        SetNewVersion(server.ServerSyncInfo, data.UserId)
        server.ServerSyncInfo.Write(server.SyncInfoFullname)
      End If

      If doImport AndAlso content.Length > 0 Then
        data.ClientSyncInfo.Read(data.LocalSyncInfoFullname)
        If data.ClientSyncInfo.GUID <> server.ServerSyncInfo.GUID Then
          WriteDownload(data, content)
          data.ClientSyncInfo.Copy(server.ServerSyncInfo)
          data.ClientSyncInfo.User = data.UserId
          data.ClientSyncInfo.Write(data.LocalSyncInfoFullname)
          downloaded = True
        End If
      End If

    Finally
      locker.Close()
    End Try

    Return downloaded
  End Function

  ''' <summary>
  ''' The export files of the download folder in the order of their numbers ("Export.xml [3].xml"
  ''' gives 3). Reading stops at the first file that cannot be read yet, so later changes are
  ''' never sent before earlier ones.
  ''' </summary>
  Private Shared Function GetExportFiles(ByVal data As SyncHelper.Data) As List(Of WorkerFile)
    Dim result As New List(Of WorkerFile)
    Dim dir As New DirectoryInfo(data.LocalDownloadPath)

    If dir.Exists Then
      Dim files As New List(Of FileInfo)(dir.GetFiles(data.FindLocalExportFilenames))
      files.Sort(Function(a, b) GetFileNumber(a.Name).CompareTo(GetFileNumber(b.Name)))
      For Each fi As FileInfo In files
        Dim wf As New WorkerFile(fi)
        If Not wf.Read() Then
          Exit For
        End If
        result.Add(wf)
      Next
    End If

    Return result
  End Function

  ''' <summary>
  ''' The number between the last "[" and the last "]" of a file name, 0 without one.
  ''' </summary>
  Private Shared Function GetFileNumber(ByVal Name As String) As Integer
    Dim pos2 As Integer = Name.LastIndexOf("]")
    Dim pos1 As Integer
    If pos2 < 0 Then
      Return 0
    End If
    pos1 = Name.LastIndexOf("[", pos2)
    If pos1 < 0 Then
      Return 0
    End If
    Return PrideTor.Convert.StringToInteger(Name.Substring(pos1 + 1, pos2 - pos1 - 1))
  End Function

  ''' <summary>
  ''' Opens the server list exclusively (it is created when missing), trying again after
  ''' WaitForLockedDataMin to WaitForLockedDataMax seconds while another client holds it.
  ''' </summary>
  Private Shared Function LockServerList(ByVal data As SyncHelper.Data) As PrideTor.FileLocker
    Dim task As New LockTask(data.ServerData.CurrentListFullname)
    Dim waitMin As Integer = data.WaitForLockedDataMin * 1000
    Dim waitMax As Integer = System.Math.Max(waitMin, data.WaitForLockedDataMax * 1000)

    Dim repeater As New PrideTorTask.Repeater
    repeater.RunTask(LOCK_ATTEMPTS, task, , , waitMin, waitMax)
    Return task.Locker
  End Function

  ''' <summary>
  ''' Opens a file exclusively, for PrideTorTask.Repeater to try again while another client holds it.
  ''' </summary>
  Friend Class LockTask : Implements PrideTorTask.IRepeaterCallback
    Private _Fullname As String
    Friend Locker As PrideTor.FileLocker

    Friend Sub New(ByVal Fullname As String)
      Me._Fullname = Fullname
    End Sub

    Public Function DoExecute(ByVal Repeat As Integer, Optional ByVal data As Object = Nothing) As Boolean Implements PrideTorTask.IRepeaterCallback.DoExecute
      ' Throws while another client holds the file, which makes the repeater wait and retry.
      Me.Locker = New PrideTor.FileLocker(Me._Fullname)
      Return True
    End Function
  End Class

  Private Shared Sub SetNewVersion(ByVal info As SyncInfo, ByVal UserId As String)
    info.GUID = System.Guid.NewGuid.ToString
    info.DateTime = System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
    info.User = UserId
  End Sub

  ''' <summary>
  ''' Writes the server list as the next "Categories [n].xml" of the download folder. The file is
  ''' held exclusively while it is written, so WorkerFile.Read does not take it half written.
  ''' </summary>
  Private Shared Sub WriteDownload(ByVal data As SyncHelper.Data, ByVal content As String)
    Dim dir As New DirectoryInfo(data.LocalDownloadPath)
    Dim number As Integer = 0
    Dim fullname As String

    If Not dir.Exists Then
      dir.Create()
    End If
    For Each fi As FileInfo In dir.GetFiles(DOWNLOAD_FILENAME & " [*]" & DOWNLOAD_EXTENSION)
      number = System.Math.Max(number, GetFileNumber(fi.Name))
    Next
    fullname = data.LocalDownloadPath & DOWNLOAD_FILENAME & " [" & CStr(number + 1) & "]" & DOWNLOAD_EXTENSION

    Using fs As New FileStream(fullname, FileMode.CreateNew, FileAccess.Write, FileShare.None)
      Using sw As New StreamWriter(fs, System.Text.Encoding.Unicode)
        sw.Write(content)
      End Using
    End Using
  End Sub
#End Region

#Region " Merge "
  ''' <summary>
  ''' Applies the export files in order to the server list and returns the new list; changed
  ''' tells whether it differs from the given one. A file that cannot be parsed goes to the error
  ''' folder and is skipped; the files applied are added to merged.
  ''' </summary>
  Private Shared Function Merge( _
      ByVal content As String, _
      ByVal exportFiles As List(Of WorkerFile), _
      ByVal merged As List(Of WorkerFile), _
      ByRef changed As Boolean, _
      ByVal data As SyncHelper.Data _
    ) As String

    Dim doc As New XmlDocument
    Dim cats As XmlElement
    Dim groups As XmlElement

    If content.Length > 0 Then
      doc.LoadXml(content)
    Else
      doc.AppendChild(doc.CreateXmlDeclaration("1.0", "unicode", Nothing))
      doc.AppendChild(doc.CreateElement(ROOT_NAME))
    End If
    Dim loaded As String = doc.InnerXml
    cats = GetChild(doc.DocumentElement, ROOT_CATEGORIES, True)
    groups = GetChild(doc.DocumentElement, ROOT_CATEGORYGROUPS, True)

    For Each f As WorkerFile In exportFiles
      Dim exportDoc As New XmlDocument
      Try
        exportDoc.LoadXml(f.Data)
        If exportDoc.DocumentElement Is Nothing OrElse exportDoc.DocumentElement.Name.ToLower <> ROOT_NAME Then
          Throw New System.NullReferenceException( _
            String.Format(ThisApp.GetResource(4802), f.File.FullName))
        End If
      Catch ex As Exception
        PrideTor.Log.WriteMsg(ex)
        MoveErrorFile(f.File, data)
        Continue For
      End Try

      Dim exportCats As XmlElement = GetChild(exportDoc.DocumentElement, ROOT_CATEGORIES, False)
      If Not exportCats Is Nothing Then
        For Each node As XmlElement In GetElements(exportCats, NODE_NAME)
          MergeCategory(cats, groups, node)
        Next
      End If

      Dim exportGroups As XmlElement = GetChild(exportDoc.DocumentElement, ROOT_CATEGORYGROUPS, False)
      If Not exportGroups Is Nothing Then
        For Each node As XmlElement In GetElements(exportGroups, NODE_GROUP)
          MergeGroup(groups, node)
        Next
      End If

      merged.Add(f)
    Next

    changed = (doc.InnerXml <> loaded)
    Return doc.InnerXml
  End Function

  ''' <summary>
  ''' add: a name the server does not know is added, a known one keeps the server's colour.
  ''' edit: the colour (and the spelling of the name) is taken, a missing name is added.
  ''' del: the category goes, also from the member lists of the groups.
  ''' </summary>
  Private Shared Sub MergeCategory(ByVal cats As XmlElement, ByVal groups As XmlElement, ByVal node As XmlElement)
    Dim name As String = node.GetAttribute(KEY_NAME)
    Dim existing As XmlElement = FindByName(cats, NODE_NAME, name)
    Dim action As String = node.GetAttribute(KEY_ACTION).ToLower

    If name.Length = 0 Then
      Return
    End If

    Select Case action
      Case ActionAdd, ActionEdit
        If existing Is Nothing Then
          existing = cats.OwnerDocument.CreateElement(NODE_NAME)
          existing.SetAttribute(KEY_NAME, name)
          existing.SetAttribute(KEY_COLOR, node.GetAttribute(KEY_COLOR))
          cats.AppendChild(existing)
        ElseIf action = ActionEdit Then
          existing.SetAttribute(KEY_NAME, name)
          existing.SetAttribute(KEY_COLOR, node.GetAttribute(KEY_COLOR))
        End If

      Case ActionDeleted
        If Not existing Is Nothing Then
          cats.RemoveChild(existing)
        End If
        For Each grp As XmlElement In GetElements(groups, NODE_GROUP)
          Dim members As XmlElement = GetChild(grp, ROOT_CATEGORIES, False)
          If Not members Is Nothing Then
            Dim member As XmlElement = FindByName(members, NODE_NAME, name)
            If Not member Is Nothing Then
              members.RemoveChild(member)
            End If
          End If
        Next

    End Select
  End Sub

  ''' <summary>
  ''' add: a new group is added; for a known one the members it lacks are added. edit: the member
  ''' list is replaced by the exported one. del: the group goes.
  ''' </summary>
  Private Shared Sub MergeGroup(ByVal groups As XmlElement, ByVal node As XmlElement)
    Dim doc As XmlDocument = groups.OwnerDocument
    Dim name As String = node.GetAttribute(KEY_NAME)
    Dim existing As XmlElement = FindByName(groups, NODE_GROUP, name)
    Dim action As String = node.GetAttribute(KEY_ACTION).ToLower
    Dim members As XmlElement
    Dim exportMembers As XmlElement

    If name.Length = 0 Then
      Return
    End If

    If action = ActionDeleted Then
      If Not existing Is Nothing Then
        groups.RemoveChild(existing)
      End If
      Return
    End If

    If action <> ActionAdd AndAlso action <> ActionEdit Then
      Return
    End If

    If existing Is Nothing Then
      existing = doc.CreateElement(NODE_GROUP)
      groups.AppendChild(existing)
    End If
    existing.SetAttribute(KEY_NAME, name)
    ' The members must be the first child, which is the only one the clients read.
    members = GetChild(existing, ROOT_CATEGORIES, False)
    If members Is Nothing Then
      members = doc.CreateElement(ROOT_CATEGORIES)
    End If
    existing.PrependChild(members)
    If action = ActionEdit Then
      members.RemoveAll()
    End If

    exportMembers = GetChild(node, ROOT_CATEGORIES, False)
    If Not exportMembers Is Nothing Then
      For Each member As XmlElement In GetElements(exportMembers, NODE_NAME)
        Dim memberName As String = member.GetAttribute(KEY_NAME)
        If memberName.Length > 0 AndAlso FindByName(members, NODE_NAME, memberName) Is Nothing Then
          Dim elem As XmlElement = doc.CreateElement(NODE_NAME)
          elem.SetAttribute(KEY_NAME, memberName)
          members.AppendChild(elem)
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' The first child element with the (lower-case) tag; with create, a missing one is appended.
  ''' </summary>
  Private Shared Function GetChild(ByVal parent As XmlElement, ByVal tag As String, ByVal create As Boolean) As XmlElement
    For Each child As XmlElement In GetElements(parent, tag)
      Return child
    Next
    If create Then
      Return CType(parent.AppendChild(parent.OwnerDocument.CreateElement(tag)), XmlElement)
    End If
    Return Nothing
  End Function

  Private Shared Function GetElements(ByVal parent As XmlElement, ByVal tag As String) As List(Of XmlElement)
    Dim result As New List(Of XmlElement)
    For Each child As XmlNode In parent.ChildNodes
      If child.NodeType = XmlNodeType.Element AndAlso child.Name.ToLower = tag Then
        result.Add(CType(child, XmlElement))
      End If
    Next
    Return result
  End Function

  ''' <summary>
  ''' Names are compared without case, as Outlook does.
  ''' </summary>
  Private Shared Function FindByName(ByVal parent As XmlElement, ByVal tag As String, ByVal name As String) As XmlElement
    For Each child As XmlElement In GetElements(parent, tag)
      If String.Compare(child.GetAttribute(KEY_NAME), name, True) = 0 Then
        Return child
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Like SyncHelper's moveErrorFile: the file goes to temp\invalid under the next free name.
  ''' </summary>
  Private Shared Sub MoveErrorFile(ByVal File As FileInfo, ByVal data As SyncHelper.Data)
    Try
      Dim fname As String
      fname = PrideTor.File.GetNextFreeFileName(data.LocalExportFilename, data.LocalErrorFilesPath, False, " [*]")
      File.CopyTo(fname, False)
      File.Delete()
      PrideTor.Log.WriteMsg(String.Format(ThisApp.GetResource(4012), fname), True, "", "")
    Catch ex As Exception
      PrideTor.Log.WriteMsg(ex)
    End Try
  End Sub
#End Region

#Region " Classes "
  ''' <summary>
  ''' A file of the download folder. Read takes its text and returns False while the file is held
  ''' by a writer or has gone.
  ''' </summary>
  Friend Class WorkerFile
    Private _File As FileInfo
    Private _Data As String = ""

    Friend Sub New(ByVal File As FileInfo)
      Me._File = File
    End Sub

    Friend ReadOnly Property File() As FileInfo
      Get
        Return Me._File
      End Get
    End Property

    Friend ReadOnly Property Data() As String
      Get
        Return Me._Data
      End Get
    End Property

    Friend Function Read() As Boolean
      Try
        Me._File.Refresh()
        If Not Me._File.Exists Then
          Return False
        End If
        Using fs As New FileStream(Me._File.FullName, FileMode.Open, FileAccess.Read, FileShare.Read)
          Using sr As New StreamReader(fs)
            Me._Data = sr.ReadToEnd
          End Using
        End Using
        Return True
      Catch ex As IOException
        ' locked
        Return False
      End Try
    End Function
  End Class

  ''' <summary>
  ''' Background transfer pass, built like SyncHelper.Data.Reader.AsyncMethod: one pass at a time
  ''' for the whole process, results and failures handed over through Interlocked exchanges.
  ''' </summary>
  Friend Class AsyncMethod
    Friend Class MethodData
      Friend ReadOnly Data As SyncHelper.Data
      Friend Sub New(ByVal value As SyncHelper.Data)
        Me.Data = value
      End Sub
    End Class

    Friend Class MethodResult
      ''' <summary>
      ''' True when a server list was downloaded, so the next tick imports it.
      ''' </summary>
      Friend ReadOnly Data As Boolean
      Friend Sub New(ByVal value As Boolean)
        Me.Data = value
      End Sub
    End Class

    Private Class CallbackData
      Friend ReadOnly ResultRequested As Boolean
      Friend ReadOnly Data As MethodData
      Friend Sub New(ByVal requestResult As Boolean, ByVal value As MethodData)
        Me.ResultRequested = requestResult
        Me.Data = value
      End Sub
    End Class

#Region " Declarations "
    Private Delegate Sub MethodCaller(ByVal Data As MethodData)
    Private Delegate Function FunctionCaller(ByVal Data As MethodData) As MethodResult

    Private Shared _Worker As AsyncMethod = Nothing
    Private Shared _Result As Object = Nothing
    Private Shared _LastException As Object = Nothing
    Private Shared _Started As Nullable(Of Date) = Nothing
    Private Shared _TimeoutValue As Integer = 180000 ' 3 minutes
#End Region

    Friend Sub New(Optional ByVal TimeoutValue As Integer = 180000)
      _TimeoutValue = TimeoutValue

      Interlocked.Exchange(_Result, Nothing)                ' old method result
      Interlocked.Exchange(_LastException, Nothing)         ' old exception
      Interlocked.Exchange(_Started, Now)                   ' for Timeout
    End Sub

#Region " Methods "
    Private Sub MethodCall(ByVal Data As MethodData)
      Me.Execute(Data)
    End Sub

    Private Function FunctionCall(ByVal Data As MethodData) As MethodResult
      Return Me.Execute(Data)
    End Function

    Private Function Execute(ByVal Data As MethodData) As MethodResult
      Dim result As MethodResult = Nothing
      Try
        result = New MethodResult(Transfer(Data.Data))
      Catch ex As Exception
        Interlocked.Exchange(_LastException, ex)
      End Try
      Return result
    End Function

    Private Sub AsyncMethodCallback(ByVal ar As IAsyncResult)
      Try
        Dim callback As CallbackData = CType(ar.AsyncState, CallbackData)
        Dim result As MethodResult = Nothing

        If callback.ResultRequested Then
          Dim tempresult As System.Runtime.Remoting.Messaging.AsyncResult = CType(ar, System.Runtime.Remoting.Messaging.AsyncResult)
          Dim caller As FunctionCaller = CType(tempresult.AsyncDelegate, FunctionCaller)
          result = caller.EndInvoke(ar)
        End If

        Interlocked.Exchange(_Result, result)

      Catch ex As Exception
        Interlocked.Exchange(_LastException, ex)

      Finally
        ' Cleared in every case, so IsRunning turns False and a new pass can start.
        Interlocked.Exchange(_Started, Nothing)
        Interlocked.Exchange(_Worker, Nothing)

      End Try
    End Sub

    ''' <summary>
    ''' Refused while a pass runs: with AsyncRunningException, or with TimeoutException once the
    ''' pass has run longer than its timeout.
    ''' </summary>
    Friend Shared Sub Invoke(ByVal Data As MethodData, ByVal requestResult As Boolean, ByVal TimeoutValue As Integer)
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

#Region " Shared Properties "
    Friend Shared Function Result() As MethodResult
      ' A result is returned once, and Nothing after that.
      Return CType(Interlocked.Exchange(_Result, Nothing), MethodResult)
    End Function

    Friend Shared ReadOnly Property IsRunning() As Boolean
      Get
        Return Not _Worker Is Nothing
      End Get
    End Property

    Friend Shared ReadOnly Property Timeout() As Boolean
      Get
        Dim started As Nullable(Of Date) = _Started
        If started.HasValue Then
          Return Date.Now.Subtract(started.Value).TotalMilliseconds >= _TimeoutValue
        End If
        Return False
      End Get
    End Property

    Friend Shared Sub ThrowLastException()
      ' Taken and cleared, then thrown again with the original as inner exception.
      Dim e As Exception = CType(Interlocked.Exchange(_LastException, Nothing), Exception)
      If Not e Is Nothing Then
        Throw New Exception(e.Message, e)
      End If
    End Sub
#End Region

  End Class

  ''' <summary>
  ''' Errors of the sync folder. Every message is German when LangId is 1031 and English for any
  ''' other language id.
  ''' </summary>
  Friend Class Exceptions

    Private Shared Function IsGerman() As Boolean
      Return PrideTor.Language.LangId = 1031
    End Function

    ''' <summary>
    ''' The sync folder cannot be switched while a sync is waiting or running.
    ''' </summary>
    Friend Class InvalidWhileSyncException
      Inherits ApplicationException
      Friend Sub New(Optional ByVal inner As Exception = Nothing)
        MyBase.New(GetMsg(), inner)
      End Sub
      Private Shared Function GetMsg() As String
        If IsGerman() Then
          Return String.Format("Während der Synchronisierung ist dies nicht möglich.{0}Bitte versuchen Sie es später noch einmal.", vbNewLine)
        Else
          Return String.Format("This is not possible while synchronizing.{0}Please try again later.", vbNewLine)
        End If
      End Function
    End Class

    Friend Class DefListMissingException
      Inherits ApplicationException
      Friend Sub New(Optional ByVal inner As Exception = Nothing)
        MyBase.New(GetMsg(), inner)
      End Sub
      Private Shared Function GetMsg() As String
        If IsGerman() Then
          Return "Im Katalog der Kategorielisten ist keine Standardliste festgelegt."
        Else
          Return "The catalog of category lists names no default list."
        End If
      End Function
    End Class

    Friend Class UserIdMissingException
      Inherits ApplicationException
      Friend Sub New(Optional ByVal inner As Exception = Nothing)
        MyBase.New(GetMsg(), inner)
      End Sub
      Private Shared Function GetMsg() As String
        If IsGerman() Then
          Return "Es ist keine Benutzerkennung festgelegt. Die Standardliste wird verwendet."
        Else
          Return "No user id is set. The default list is used."
        End If
      End Function
    End Class

    Friend Class CreateDirectoryException
      Inherits ApplicationException
      Friend Sub New(ByVal Folder As String, Optional ByVal inner As Exception = Nothing)
        MyBase.New(GetMsg(Folder), inner)
      End Sub
      Private Shared Function GetMsg(ByVal Folder As String) As String
        If IsGerman() Then
          Return String.Format("Der Ordner '{0}' konnte nicht erstellt werden.", Folder)
        Else
          Return String.Format("The folder '{0}' could not be created.", Folder)
        End If
      End Function
    End Class

    Friend Class DirectoryMissingException
      Inherits ApplicationException
      Friend Sub New(ByVal Folder As String, Optional ByVal inner As Exception = Nothing)
        MyBase.New(GetMsg(Folder), inner)
      End Sub
      Private Shared Function GetMsg(ByVal Folder As String) As String
        If IsGerman() Then
          Return String.Format("Der Ordner '{0}' wurde nicht gefunden.", Folder)
        Else
          Return String.Format("The folder '{0}' was not found.", Folder)
        End If
      End Function
    End Class

    Friend Class CatalogMissingException
      Inherits ApplicationException
      Friend Sub New(ByVal Fullname As String, Optional ByVal inner As Exception = Nothing)
        MyBase.New(GetMsg(Fullname), inner)
      End Sub
      Private Shared Function GetMsg(ByVal Fullname As String) As String
        If IsGerman() Then
          Return String.Format("Der Katalog der Kategorielisten '{0}' wurde nicht gefunden.", Fullname)
        Else
          Return String.Format("The catalog of category lists '{0}' was not found.", Fullname)
        End If
      End Function
    End Class

  End Class
#End Region

End Class
