' Lets the user copy the category list that Outlook keeps as a hidden item in a calendar folder
' from one store to another, using Redemption objects. Display labels the controls and shows the
' form modally. The Source and Target buttons call PickList, which writes the chosen folder, the
' hidden list item and its lowercased XML back into the form's fields through ByRef arguments.
' CompareLists and EnableControls read those fields to update the status label and the Copy
' button. Copy hands the stored source item and target folder to CopyMasterlist, and GetResource
' supplies every visible text by Text_ID plus the language offset.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Text
Imports System.Xml
Imports Microsoft.Office.Interop
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports CategoryManager.PrideTor
Imports CategoryManager.PrideTor.ControlsTT
Imports Redemption

Friend Class frmCopyLists
    Implements IControlResource

    Private _owner As Windows.Forms.IWin32Window = Nothing
    Private _parent As Object = Nothing 'parent of this form      
    Private _isLoaded As Boolean = False
    Private _ignoreEvent As Boolean = False

    ''' <summary>
    ''' Per-side state filled by PickList; the List strings hold lowercased XML that is used only to
    ''' compare the two sides.
    ''' </summary>
    Private _SourceFolder As RDOFolder = Nothing
    Private _TargetFolder As RDOFolder = Nothing
    Private _SourceMsg As RDOMail = Nothing
    Private _TargetMsg As RDOMail = Nothing
    Private _SourceList As String = ""
    Private _TargetList As String = ""
    ''' <summary>
    ''' Set only when a source folder is picked, and reused after a copy to show the target's new
    ''' count.
    ''' </summary>
    Private _SourceCount As Integer

    ''' <summary>
    ''' Passed to HiddenItems.Item to find the list item and to HiddenItems.Add to create it.
    ''' </summary>
    Private Const MSG_SUBJECT As String = "IPM.Configuration.CategoryList"

#Region "  main form control  "


    ''' <summary>
    ''' Gives each text-bearing control a ControlDescription for its Text_ID and sets the status
    ''' labels' tags to Nothing before LabelControls runs. It then sets the initial Copy state and
    ''' blocks in ShowDialog until the form closes.
    ''' </summary>
    Friend Sub Display(Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing)

        _owner = owner
        Me.Tag = New ControlDescription(Text_ID.txtForm)
        cmdCopy.Tag = New ControlDescription(Text_ID.txtOK)
        cmdClose.Tag = New ControlDescription(Text_ID.txtCancel)
        Label1.Tag = New ControlDescription(Text_ID.txtListIntro)

        cmdSource.Tag = New ControlDescription(Text_ID.txtSourceHelp)
        cmdTarget.Tag = New ControlDescription(Text_ID.txtTargetHelp)

        lblCompare.Tag = Nothing
        lblSourceFolder.Tag = Nothing
        lblSourceList.Tag = Nothing
        lblTargetFolder.Tag = Nothing
        lblTargetList.Tag = Nothing

        LabelControls(Me, New Windows.Forms.ToolTip)
        EnableControls()

        Me.ShowDialog(owner)

    End Sub

    ''' <summary>
    ''' The target item is looked up again if PickList found none. An existing item is overwritten
    ''' only after the user confirms, and a missing one is created. After the copy the target string
    ''' is set equal to the source string, so CompareLists reports the lists as identical without
    ''' rereading the store.
    ''' </summary>
    Private Sub CopyMasterlist(ByVal CopyThisMsg As RDOMail, ByVal TargetFolder As RDOFolder, ByVal TargetMsg As RDOMail)

        Dim hiddenItems As RDOItems = TargetFolder.HiddenItems

        If TargetMsg Is Nothing Then
            TargetMsg = hiddenItems.Item(MSG_SUBJECT)
        End If

        If TargetMsg IsNot Nothing Then
            ' Both No and Cancel leave the target untouched.
            If MsgBox(GetResource(Text_ID.txtMsgReplaceList), MsgBoxStyle.YesNoCancel) <> MsgBoxResult.Yes Then
                Exit Sub
            End If
        Else
            TargetMsg = hiddenItems.Add(MSG_SUBJECT)
        End If

        ' The copied properties are only persisted by the following Save.
        CopyThisMsg.CopyTo(TargetMsg)
        TargetMsg.Save()
        _TargetList = _SourceList
        CompareLists()
        lblTargetList.Text = String.Format(GetResource(Text_ID.txtMsgConList), _SourceCount)

    End Sub

    ''' <summary>
    ''' Folder, Msg and List are ByRef, so the caller's source or target fields are replaced
    ''' directly. If the picker is cancelled, nothing changes, including the labels.
    ''' </summary>
    Private Sub PickList(ByRef Folder As RDOFolder, ByVal DlgCaption As String, ByRef Msg As RDOMail,
                         ByVal lblFolder As Windows.Forms.Label, ByVal lblList As Windows.Forms.Label,
                         ByRef List As String, ByVal IsSource As Boolean)

        Dim s As RDOSession = Dimdo.Session
        Dim Store As RDOStore = Nothing
        Dim PickedFolder As RDOFolder = Nothing
        Dim hiddenItems As RDOItems = Nothing
        Dim cnt As Integer

        ' Reopens the picker at the previously chosen folder so a second pick starts from there.
        If Folder IsNot Nothing Then
            PickedFolder = s.PickFolder(Folder, DlgCaption,
                                        , CType(9, rdoPickFolderFlags), Outlook.OlItemType.olAppointmentItem)
        Else
            PickedFolder = s.PickFolder(, DlgCaption,
                                        , CType(9, rdoPickFolderFlags), Outlook.OlItemType.olAppointmentItem)
        End If

        If PickedFolder IsNot Nothing Then
            Store = PickedFolder.Store
            Folder = PickedFolder
            hiddenItems = Folder.HiddenItems
            ' Msg becomes Nothing when the folder has no list item, which keeps Copy disabled for
            ' the source side.
            Msg = hiddenItems.Item(MSG_SUBJECT)

            lblFolder.Text = Store.Name

            If Msg IsNot Nothing Then
                cnt = GetCategoriesCount(Msg, List)
                lblList.Text = String.Format(GetResource(Text_ID.txtMsgConList), cnt)
            Else
                List = ""
                ' cnt is still 0 here, and the format text has no placeholder, so the label shows
                ' the plain "no list" text.
                lblList.Text = String.Format(GetResource(Text_ID.txtMsgNoList), cnt)
            End If

            ' Only the source count is kept, because CopyMasterlist uses it to label the target
            ' after copying.
            If IsSource Then
                _SourceCount = cnt
            End If

            CompareLists()
            EnableControls()
        End If

    End Sub

    ''' <summary>
    ''' Reports a result only when both sides have a list string; otherwise it clears the label. The
    ''' comparison is of the whole lowercased XML text, so two lists with the same categories but
    ''' different attribute order count as different.
    ''' </summary>
    Private Sub CompareLists()
        If _SourceList.Length > 0 AndAlso _TargetList.Length > 0 Then
            If _SourceList <> _TargetList Then
                lblCompare.Text = GetResource(Text_ID.txtMsgConDiff)
            Else
                lblCompare.Text = GetResource(Text_ID.txtMsgConEqual)
            End If
        Else
            lblCompare.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Reads the item's roaming XML stream property, converts the returned object array to bytes
    ''' and decodes them as UTF-8. It then counts the child nodes of the top-level element named
    ''' "categories", compared case-insensitively. It returns 0 when there is no item, no stream or
    ''' no such element. On any exception it logs the error, shows the message and returns 0, and
    ''' List keeps its previous value because the assignment is never reached.
    ''' </summary>
    Private Function GetCategoriesCount(ByVal Msg As RDOMail, ByRef List As String) As Integer

        Dim XmlNodes As XmlNodeList
        Dim xmlStr As String
        Dim xmlDoc As XmlDocument
        Dim i As Integer
        Dim Node As XmlNode
        Dim cnt As Integer
        Dim obj As Object
        Dim b() As Byte

        Try
            xmlDoc = Nothing
            XmlNodes = Nothing
            Node = Nothing
            obj = Nothing
            xmlStr = ""

            If Msg IsNot Nothing Then
                obj = Msg(CType(MAPITags.PR_ROAMING_XMLSTREAM, MAPITags))
                b = PrideTor.Convert.ObjToByte(CType(obj, Object()))
                xmlStr = System.Text.Encoding.UTF8.GetString(b)
            End If

            If xmlStr.Length > 0 Then

                xmlDoc = New XmlDocument
                xmlDoc.LoadXml(xmlStr)
                ' Only the document's direct children are searched, so a "categories" element
                ' nested deeper is not found.
                XmlNodes = xmlDoc.ChildNodes

                If XmlNodes IsNot Nothing Then
                    For i = 0 To XmlNodes.Count - 1
                        Node = XmlNodes.Item(i)
                        If Node.Name.ToLower = "categories" Then
                            XmlNodes = Node.ChildNodes
                            ' Counts every child node. For example, a categories element holding
                            ' two category elements gives 2.
                            cnt = XmlNodes.Count
                            Exit For
                        End If
                    Next
                End If
            End If

            ' Lowercased so that case differences alone don't make CompareLists report different
            ' lists.
            List = xmlStr.ToLower

            Return cnt

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Return 0
        End Try

    End Function
#End Region

#Region "  button handler  "


    ''' <summary>
    ''' The wait cursor is restored in Finally, even when the copy throws.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click

        Try
            Me.Cursor = Windows.Forms.Cursors.WaitCursor
            CopyMasterlist(_SourceMsg, _TargetFolder, _TargetMsg)
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            Me.Cursor = Windows.Forms.Cursors.Default
        End Try

    End Sub

    Private Sub cmdSource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSource.Click
        Try
            ' IsSource True makes this pick update _SourceCount.
            PickList(_SourceFolder, GetResource(Text_ID.txtPickSource), _SourceMsg, lblSourceFolder, lblSourceList,
                     _SourceList, True)
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub cmdTarget_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTarget.Click
        Try
            PickList(_TargetFolder, GetResource(Text_ID.txtPickTarget), _TargetMsg, lblTargetFolder, lblTargetList,
                     _TargetList, False)
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub
#End Region

#Region "  eventhandler and functions to control the main form  "

    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return _isLoaded
        End Get
    End Property

    Friend ReadOnly Property MyParent() As Object
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Copy needs only the source item and the target folder, since CopyMasterlist creates a
    ''' missing target item. When Copy is enabled it also gets focus.
    ''' </summary>
    Private Sub EnableControls(Optional ByVal disableAll As Boolean = False)

        Try
            If _SourceMsg IsNot Nothing AndAlso _TargetFolder IsNot Nothing Then
                cmdCopy.Enabled = True
                cmdCopy.Select()
            Else
                cmdCopy.Enabled = False
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Together with Dialog_Load, this keeps IsLoaded true only while the form is open.
    ''' </summary>
    Private Sub Dialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        _isLoaded = False
    End Sub


    Private Sub Dialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        _isLoaded = True
    End Sub

#End Region

    ''' <summary>
    ''' Values start at 2000 and rise by one each. GetResource adds Language.Offset to them before
    ''' matching.
    ''' </summary>
    Private Enum Text_ID
        txtForm = 2000
        txtOK
        txtCancel
        txtListIntro
        txtSourceHelp
        txtTargetHelp
        txtMsgListCopied
        txtPickSource
        txtPickTarget
        txtMsgConDiff
        txtMsgConEqual
        txtMsgReplaceList
        txtMsgConList
        txtMsgNoList
    End Enum

#Region "  interface IControlResource"

    Public ReadOnly Property Formular() As Windows.Forms.Form Implements PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string for tag 0 or for any ID that no case matches. With an offset of 0
    ''' the first block of cases matches, and with 10000 the second does. For example, txtOK is
    ''' 2001, which gives "&amp;Kopieren", while 2001 + 10000 = 12001 gives "&amp;Copy".
    ''' </summary>
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource

        Dim ID As Integer = 0
        Dim h As String = ""

        If Tag <> 0 Then
            ID = Tag + Language.Offset
            Select Case ID


                Case Text_ID.txtForm : h = " Kategorienliste kopieren"
                Case Text_ID.txtOK : h = "&Kopieren"
                Case Text_ID.txtCancel : h = "Beenden"
                Case Text_ID.txtListIntro
                    h = "Outlook speichert Ihre Kategorienliste im Kalender. "
                    h &= ControlChars.CrLf & "Kopieren Sie die Liste von einem Speicherort"
                    h &= ControlChars.CrLf & "(Kalender eines Postfachsoder einer PST-Datei)"
                    h &= ControlChars.CrLf & "in einen anderen. Die Zielliste wird dabei ersetzt."

                Case Text_ID.txtSourceHelp : h = "&Quelle..."
                Case Text_ID.txtTargetHelp : h = "&Ziel..."

                Case Text_ID.txtMsgListCopied : h = "Die Liste wurde kopiert."


                Case Text_ID.txtPickSource : h = "Quellverzeichnis wählen"
                Case Text_ID.txtPickTarget : h = "Zielverzeichnis wählen"

                Case Text_ID.txtMsgConDiff : h = "Die Listen sind unterschiedlich"
                Case Text_ID.txtMsgConEqual : h = "Die Listen sind identisch"

                Case Text_ID.txtMsgReplaceList
                    h = "Das Ziel enthält bereits eine Kategorienliste."
                    h &= ControlChars.CrLf & "Möchten Sie die ersetzen?"

                ' Contains a {0} placeholder that callers fill with String.Format.
                Case Text_ID.txtMsgConList : h = "Die Liste enthält {0} Kategorien"

                Case Text_ID.txtMsgNoList : h = "Keine Liste vorhanden"


                Case Text_ID.txtForm + 10000 : h = " Copy Category List"
                Case Text_ID.txtOK + 10000 : h = "&Copy"
                Case Text_ID.txtCancel + 10000 : h = "Close"
                Case Text_ID.txtListIntro + 10000
                    h = "Outlook stores your category list in the calendar. "
                    h &= ControlChars.CrLf & "Copy the list from one store (mailbox or PST file)"
                    h &= ControlChars.CrLf & "to another one. The target list will be replaced."

                Case Text_ID.txtSourceHelp + 10000 : h = "&Source..."
                Case Text_ID.txtTargetHelp + 10000 : h = "&Target..."

                Case Text_ID.txtMsgListCopied + 10000 : h = "The list has been copied."


                Case Text_ID.txtPickSource + 10000 : h = "Select source folder"
                Case Text_ID.txtPickTarget + 10000 : h = "Select target folder"

                Case Text_ID.txtMsgConDiff + 10000 : h = "The lists are different"
                Case Text_ID.txtMsgConEqual + 10000 : h = "The lists are equal"

                Case Text_ID.txtMsgReplaceList + 10000
                    h = "There is already a category list in the target folder."
                    h &= ControlChars.CrLf & "Do you want to replace it?"

                Case Text_ID.txtMsgConList + 10000 : h = "The list contains {0} categories"

                Case Text_ID.txtMsgNoList + 10000 : h = "The list does not exist"
            End Select
        End If
        Return h

    End Function

#End Region

End Class
