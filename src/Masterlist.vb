' Keeps Outlook's category master list, stored as an XML stream on a hidden item of the default
' calendar folder, in step with category changes, and writes CSV backups of it. Masterlist.Save
' loads the XML through MasterlistXml and applies deletions, additions and edits. It copies edited
' colors and shortcuts onto the Outlook session categories, then writes the XML back and refills
' the caller's list. MasterlistXml edits the parsed document in memory and passes it to
' MasterlistMessage, which reads and writes the raw stream through RDO and caches the last
' document with its modification time in shared fields. When the stream does not parse,
' MasterlistMessage backs it up and tries MasterlistRepairer: first it trims a duplicate root end
' tag, then it rebuilds the text by string search.
Imports System.Threading

Friend Class Masterlist

#Region "Members"

    ''' <summary>
    ''' Each Masterlist has one MasterlistXml, which holds the parsed document and its root between
    ''' Load and Save. Masterlist.Save therefore calls Load on it before any edit.
    ''' </summary>
    Private _Xml As MasterlistXml = New MasterlistXml()
    Private Shared ReadOnly _BackupMsg As String = "Export ({0} Kategorien): {1}"

#End Region


#Region "Public members"

    ''' <summary>
    '''Gibt an, ob die Masterlist fehlerhaft ist
    ''' </summary>
    Friend Shared ReadOnly Property IsCorrupt() As Boolean
        Get
            ' Reflects the shared flag that MasterlistMessage sets when a hidden item's stream
            ' could not be parsed even after both repair attempts. The flag is cleared when a new
            ' read starts and after a successful write.
            Return MasterlistMessage.IsCorrupt()
        End Get
    End Property

    ''' <summary>
    ''' Lädt die Masterlist
    ''' </summary>
    Friend Function Load() As CategoryList

        ' Each call rereads through MasterlistMessage, and an unchanged hidden item is served from
        ' its cache. A freshly read document may be deduplicated, written back and backed up as a
        ' side effect before the list is returned.
        Return _Xml.Load()

    End Function

    ''' <summary>
    ''' Speichert die Masterlist
    ''' </summary>
    ''' <param name="SC">Synchronisierte Listen</param>
    Friend Sub Save(ByVal SC As SyncLists)

        ' Becomes True only when a deletion actually removed a node or an add/edit list was
        ' non-empty, and only then is anything written back.
        Dim IsModified As Boolean
        Dim x As Integer
        Dim Items As CategoryList = Nothing

        ' Reloading is required before editing. It sets the root and the live child list that
        ' FindCategory, Delete and Edit depend on, and it picks up changes made to the hidden item
        ' since the last load.
        _Xml.Load()

        Items = SC.DeletedCategories
        ' CategoryList is indexed from 1 here. A deletion counts as a change only when a node with
        ' that name, compared case-insensitively, was found and removed.
        For x = 1 To Items.Count
            If _Xml.Delete(Items(x).Name) = MasterlistXml.EditXmlAction.Deleted Then
                IsModified = True
            End If
        Next

        ' Additions are applied before edits. Because Edit appends a node whenever the name is
        ' missing, an edited category that is absent from the XML is added rather than skipped.
        If EditList(SC.AddedCategories) Then IsModified = True
        If EditList(SC.EditedCategories) Then IsModified = True

        ' When nothing changed, nothing is written and SC.NewMasterlist is left exactly as the
        ' caller passed it.
        If IsModified Then
            _Xml.Save()
            ' GetCategoryList clears SC.NewMasterlist and refills it from the document just saved,
            ' so the caller sees names, GUIDs, colors and shortcuts as stored.
            _Xml.GetCategoryList(SC.NewMasterlist)
        End If

    End Sub

#End Region


#Region "Public shared members"

    ''' <summary>
    ''' Backupdatei in angemeldetem Profilverzeichnis erstellen
    ''' </summary>
    ''' <remarks>
    ''' Direkt nach Äffnen der Masterlist machen
    ''' </remarks>
    Friend Shared Sub BackupOutlookCategories()

        Dim List As CategoryList = GetCategoryListFromNameSpace()
        ' Backups go to a Backups subfolder of the user application data folder, created if
        ' needed. The fixed file name mcl_ol.csv means every call targets the same file.
        Dim FolderName As String = PrideTor.Folder.GetFolderUserAppData() & "Backups\"
        Dim VbOfDir As PrideTor.Directory = New PrideTor.Directory(FolderName)
        VbOfDir.Create()

        Dim Filename As String = FolderName & "mcl_ol.csv"
        ' Export throws FileFormatNotSupportedException for any extension other than .txt or .csv;
        ' the .csv name here always passes that check.
        Export(List, Filename)

    End Sub

    ''' <summary>
    ''' Backupdatei in angemeldetem Profilverzeichnis erstellen
    ''' </summary>
    ''' <remarks>
    ''' Direkt nach Äffnen der Masterlist machen
    ''' </remarks>
    Friend Shared Sub BackupMessageCategories(ByVal List As CategoryList)

        ' Uses the same folder as the other backups with the fixed name mcl_msg.csv.
        ' MasterlistXml.Load calls this with the list it has just read from the hidden item.
        Dim FolderName As String = PrideTor.Folder.GetFolderUserAppData() & "Backups\"
        Dim VbOfDir As PrideTor.Directory = New PrideTor.Directory(FolderName)
        VbOfDir.Create()

        Dim Filename As String = FolderName & "mcl_msg.csv"
        Export(List, Filename)

    End Sub

    ''' <summary>
    ''' Backupdatei in angemeldetem Profilverzeichnis erstellen
    ''' </summary>
    ''' <remarks>
    ''' Direkt nach Äffnen der Masterlist machen
    ''' </remarks>
    Friend Shared Sub BackupCMCategories(ByVal List As CategoryList)

        ' Same pattern as the other backup methods, written to mcl_cm.csv; the list to back up
        ' comes from the caller.
        Dim FolderName As String = PrideTor.Folder.GetFolderUserAppData() & "Backups\"
        Dim VbOfDir As PrideTor.Directory = New PrideTor.Directory(FolderName)
        VbOfDir.Create()

        Dim Filename As String = FolderName & "mcl_cm.csv"
        Export(List, Filename)

    End Sub

    ''' <summary>
    ''' Liste in CSV-Datei exportieren
    ''' </summary>
    ''' <param name="List">Zu exportierende Liste</param>
    ''' <param name="Filename">Pfad zur Datei</param>
    Friend Shared Sub Export(ByVal List As CategoryList, ByVal Filename As String)

        Dim VbofFile As PrideTor.File = New PrideTor.File(Filename)

        ' The format is chosen only by the file extension: .txt and .csv both receive the CSV text
        ' from MasterlistConverter. Any other extension throws before anything is written.
        Select Case VbofFile.Extension()
            Case ".txt", ".csv"
                Dim Content As String = MasterlistConverter.ToCsv(List)
                VbofFile.Write(Content, False)
            Case Else
                Throw New ThisApp.Exceptions.FileFormatNotSupportedException()
        End Select

    End Sub


#End Region


#Region "Private shared members"

    ''' <summary>
    ''' Liste aus Kategorien im Namespace extrahieren
    ''' </summary>
    ''' <returns>Kategorien im Namespace</returns>
    ''' <remarks >Kategorien enthalten keine Benutzungseinstellungen und keine zugeordneten Elemente</remarks>
    Friend Shared Function GetCategoryListFromNameSpace() As CategoryList

        Dim OutlookCats As Microsoft.Office.Interop.Outlook.Categories = PrideTor.Outlook.MsSession.Categories()
        Dim CList As CategoryList = New CategoryList()
        Dim CItem As CategoryListItem
        Dim x As Integer

        ' Outlook's Categories collection is 1-based, hence the loop from 1 to Count. Each entry
        ' is copied into a new CategoryListItem in collection order.
        For x = 1 To OutlookCats.Count()
            CItem = New CategoryListItem()
            CItem.CopyFrom(OutlookCats.Item(x))
            CList.Append(CItem)
        Next

        Return CList

    End Function

#End Region


#Region "Private members"

    ''' <summary>
    ''' Liste in die Masterlist übernehmen
    ''' </summary>
    ''' <param name="List">Zu übernehmende Kategorien</param>
    ''' <returns>true, wenn Masterlist geändert wurde</returns>
    Private Function EditList(ByVal List As CategoryList) As Boolean

        Dim x As Integer
        Dim Item As CategoryListItem = Nothing
        Dim IsModified As Boolean = False

        ' Every item goes through MasterlistXml.Edit, which appends a node for unknown names and
        ' updates existing ones. Only items reported as Edited are copied onto the Outlook
        ' session; added ones are not.
        For x = 1 To List.Count()
            Item = List(x)
            If _Xml.Edit(Item) = MasterlistXml.EditXmlAction.Edited Then
                EditOutlookCategory(Item)
            End If
            ' Set for every item regardless of the Edit result, so the function returns True
            ' whenever List is non-empty and False only for an empty list.
            IsModified = True
        Next

        Return IsModified

    End Function

    ''' <summary>
    ''' Kategorie im Namespace ändern
    ''' </summary>
    ''' <param name="Item">Zu ändernde Kategorie und Eigenschaften</param>
    ''' <remarks>
    ''' Kategorien im Namespace enthalten keine Benutzungseinstellungen (Anzahl, benutzt am, zuletzt im Kalender benutzt)
    ''' </remarks>
    Private Sub EditOutlookCategory(ByVal Item As CategoryListItem)

        ' The lookup tries the old name first, so a renamed category is still found under its
        ' Outlook name, then falls back to the current name. Any exception from the session or the
        ' setters is logged and swallowed, so one failing category does not stop EditList.
        Try
            Dim OutlookCats As Microsoft.Office.Interop.Outlook.Categories = PrideTor.Outlook.MsSession.Categories()
            Dim OutlookCat As Microsoft.Office.Interop.Outlook.Category = Nothing
            Dim CategoryName As String = ""

            ' Name fällt doppelt und dreifach weg, falls doppelte Kategorie vorher schon als kopiert und umbenannt      
            If Item.OldName.Length > 0 Then
                ' Nach Umbenennung suchen
                CategoryName = Item.OldName
                OutlookCat = OutlookCats.Item(CategoryName)
            End If
            If OutlookCat Is Nothing Then
                ' Kopiert und in Masterlist, jedoch falscher Name in Masterlist hinterlegt
                CategoryName = Item.Name
                OutlookCat = OutlookCats.Item(CategoryName)
            End If

            If Not OutlookCat Is Nothing Then
                ' A value of -2 means "leave unchanged": the Outlook color or shortcut is
                ' overwritten only for other values, the same way EditCategory treats -2 in the
                ' XML. The color written to Outlook comes from ColorOOM, not from Color.
                If Item.Color <> -2 Then
                    OutlookCat.Color() = Item.ColorOOM()
                End If
                If Item.ShortCut <> -2 Then
                    OutlookCat.ShortcutKey() = Item.ShortCut
                End If
            Else
                ' CategoryName holds the last name tried, which is the current name when both
                ' lookups missed.
                PrideTor.Log.WriteMsg("Category not found: " & CategoryName)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub

#End Region


#Region "Masterlist XML"

    ''' <summary>
    ''' Inhalt der Masterlist, hier Xml
    ''' </summary>
    Private Class MasterlistXml

        ' Privates ausgeblendete Kategorienliste als Message
        Private _HiddenMsg As MasterlistMessage = New MasterlistMessage()
        ''' <summary>
        ''' _Doc is this instance's own document: GetDocument returns a clone, and the Document
        ''' setter clones again before storing. Edits here therefore do not reach the shared cache
        ''' until Save hands the document over.
        ''' </summary>
        Private _Doc As System.Xml.XmlDocument = Nothing
        Private _Root As System.Xml.XmlNode = Nothing
        ''' <summary>
        ''' _Childs is the live ChildNodes list of _Root. Nodes appended or removed through _Root
        ''' show up in it immediately, which FindCategory relies on after Edit has added a node.
        ''' </summary>
        Private _Childs As System.Xml.XmlNodeList = Nothing
        ''' <summary>
        ''' Copied into lastSessionUsed of every added or edited node. Its value comes from the
        ''' root's lastSavedSession attribute, or "1" for a document built from the Outlook
        ''' categories.
        ''' </summary>
        Private _LastSavedSession As String = ""

        ''' <summary>
        ''' Written into every per-module lastTimeUsed attribute when a node is created;
        ''' lastTimeUsed itself gets the current time instead.
        ''' </summary>
        Private Const DEF_TIME As String = "1601-01-01T00:00:00.000"
        Private Const ROOT_NAME As String = "categories"

        Private Const NODE_NAME As String = "category"
        Private Const KEY_NS As String = "xmlns"
        Private Const KEY_NAME As String = "name"
        Private Const KEY_COLOR As String = "color"
        Private Const KEY_KBD As String = "keyboardShortcut"
        Private Const KEY_UCOUNT As String = "usageCount"
        Private Const KEY_LTUNOTE As String = "lastTimeUsedNotes"
        Private Const KEY_LTUJOURNAL As String = "lastTimeUsedJournal"
        Private Const KEY_LTUCONTACT As String = "lastTimeUsedContacts"
        Private Const KEY_LTUTASK As String = "lastTimeUsedTasks"
        Private Const KEY_LTUCAL As String = "lastTimeUsedCalendar"
        Private Const KEY_LTUMAIL As String = "lastTimeUsedMail"
        Private Const KEY_LTU As String = "lastTimeUsed"
        Private Const KEY_LSU As String = "lastSessionUsed"
        Private Const KEY_GUID As String = "guid"

        ''' <summary>
        ''' Result of Edit and Delete. Masterlist.Save counts Deleted as a change and copies only
        ''' Edited items onto Outlook; None is returned only by Delete.
        ''' </summary>
        Friend Enum EditXmlAction

            None
            Added
            Edited
            Deleted

        End Enum

        ''' <summary>
        ''' XML laden
        ''' </summary>
        ''' <returns>Kategorienliste</returns>
        Friend Function Load() As CategoryList

            Dim Attrs As System.Xml.XmlAttributeCollection
            Dim SessionUsedNode As System.Xml.XmlNode
            Dim Cats As CategoryList
            Dim flagNewDoc As Boolean = False
            Dim flagTriedRepair As Boolean = False
            Dim IsModified As Boolean = False

            ' Masterlist aus Message holen
            _Root = Nothing
            _Childs = Nothing
            ' flagNewDoc is True when the stream was read anew rather than taken from the cache,
            ' and flagTriedRepair is True when parsing needed a repair. A fresh read that needed
            ' no repair marks the list for a CSV backup below.
            _Doc = _HiddenMsg.GetDocument(flagNewDoc, flagTriedRepair)
            If Not _Doc Is Nothing AndAlso flagNewDoc AndAlso Not flagTriedRepair Then
                IsModified = True
            End If
            ' Kategorieliste erstellen
            If _Doc Is Nothing OrElse flagNewDoc Then
                _LastSavedSession = ""
                If _Doc Is Nothing Then
                    ' When there is no usable stream, a new document is built from the Outlook
                    ' session categories. GetRootChilds must run before Save, because Save reads
                    ' the lastSavedTime attribute through _Root.
                    CreateFromOutlookCategories()
                    GetRootChilds()
                    Save()
                Else
                    GetRootChilds()
                End If
                Dim Removed As Integer = 0
                ' A failure during deduplication is logged and ignored. Removed keeps whatever
                ' count was reached, because the count is passed ByRef.
                Try
                    RemoveDuplicates(Removed)
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
                ' Removing duplicates forces a write and clears IsModified, so no CSV backup of
                ' the message list is made in that call. Resource 4011 is a format string that
                ' takes the removed count.
                If Removed > 0 Then
                    IsModified = False
                    PrideTor.Log.WriteMsg(String.Format(ThisApp.GetResource(4011), Removed))
                    Save()
                End If
            Else
                GetRootChilds()
            End If

            ' Last saved sesssion, um bei Bearbeitung die Session abzugleichen (benutzt am, usage count)
            Attrs = _Root.Attributes()
            ' If the root has no lastSavedSession attribute, _LastSavedSession keeps the value set
            ' above or left by an earlier Load.
            SessionUsedNode = Attrs.GetNamedItem("lastSavedSession")
            If Not SessionUsedNode Is Nothing Then
                _LastSavedSession = SessionUsedNode.Value
            End If
            Cats = New CategoryList()
            GetCategoryList(Cats)

            ' Kopie der zu importierenden Liste speichern
            Try
                ' A backup failure is only logged, so it never stops the load or changes the
                ' returned list.
                If IsModified Then
                    Masterlist.BackupMessageCategories(Cats)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

            Return Cats

        End Function

        ''' <summary>
        ''' Xml speichern
        ''' </summary>
        Friend Sub Save()

            ' lastSavedTime is refreshed only if the root already carries that attribute; a
            ' missing attribute is not created.
            Dim Attrs As System.Xml.XmlAttributeCollection = _Root.Attributes()
            Dim TimeNode As System.Xml.XmlNode = Attrs.GetNamedItem("lastSavedTime")
            If Not TimeNode Is Nothing Then
                TimeNode.Value = PrideTor.DateTime.GetNow(True)
            End If

            ' Assigning Document clones the document and writes it to the hidden item. Later
            ' changes to _Doc are not stored until Save is called again.
            _HiddenMsg.Document = _Doc

        End Sub

        ''' <summary>
        ''' Kategorie neu anlegen oder bearbeiten
        ''' </summary>
        ''' <param name="Item">Zu ändernde Kategorie</param>
        ''' <returns>Hinzugefügt/Bearbeitet/Keine Änderung</returns>
        Friend Function Edit(ByVal Item As CategoryListItem) As EditXmlAction

            Dim Cat As System.Xml.XmlNode
            ' Names are matched case-insensitively. A new node appended to _Root appears in
            ' _Childs at once, so a second Edit with the same name in the same pass edits that
            ' node instead of adding another. AddCategory may write a generated GUID back into
            ' Item.CategoryID.
            Cat = FindCategory(Item.Name)
            If Cat Is Nothing Then
                _Root.AppendChild(AddCategory(Item.Name, Item.CategoryID, Item.Color, Item.ShortCut))
                Return EditXmlAction.Added
            Else
                EditCategory(Cat, Item)
                Return EditXmlAction.Edited
            End If

        End Function

        ''' <summary>
        ''' Kategorie entfernen
        ''' </summary>
        ''' <param name="name">Kategorie</param>
        ''' <returns>Gelöscht/keine Änderung</returns>
        Friend Function Delete(ByVal name As String) As EditXmlAction

            Dim Cat As System.Xml.XmlNode
            ' Only the first case-insensitive match is removed; further nodes with the same name
            ' remain.
            Cat = FindCategory(name)
            If Not Cat Is Nothing Then
                _Root.RemoveChild(Cat)
                Return EditXmlAction.Deleted
            End If

            Return EditXmlAction.None

        End Function

        ''' <summary>
        ''' Zuletzt gespeicherte Session aktualisieren
        ''' </summary>
        Friend ReadOnly Property LastSavedSession() As String
            Get
                Return _LastSavedSession
            End Get
        End Property

        ''' <summary>
        ''' Xml-Elemente
        ''' </summary>
        ''' <param name="Node">Master-Element</param>
        ''' <param name="Item">Neue/zu ändernde Kategorie</param>
        Private Sub EditCategory(ByVal Node As System.Xml.XmlNode, ByVal Item As CategoryListItem)

            ' Only attributes that already exist on the node are updated; none are added. Example:
            ' a node without keyboardShortcut stays without it even when Item.ShortCut is 3.
            Dim Attrs As System.Xml.XmlNamedNodeMap = Node.Attributes()
            Dim AttrNode As System.Xml.XmlNode = Nothing

            ' An empty CategoryID gets a new bracketed GUID, stored on Item so the caller holds
            ' the same value that is written to the XML.
            If Item.CategoryID.Length() = 0 Then
                Item.CategoryID = PrideTor.Misc.CreateGuidInBrackets()
            End If
            AttrNode = Attrs.GetNamedItem(KEY_NAME)
            If Not AttrNode Is Nothing Then AttrNode.Value() = Item.Name()
            AttrNode = Attrs.GetNamedItem(KEY_GUID)
            If Not AttrNode Is Nothing Then AttrNode.Value() = Item.CategoryID()

            ' Benutzungseinstellungen für farblose und kurzbefehllose Kategorien nicht überschreiben
            If Item.Color() <> -2 Then
                AttrNode = Attrs.GetNamedItem(KEY_COLOR)
                If Not AttrNode Is Nothing Then AttrNode.Value() = CStr(Item.Color)
            End If
            If Item.ShortCut() <> -2 Then
                AttrNode = Attrs.GetNamedItem(KEY_KBD)
                If Not AttrNode Is Nothing Then AttrNode.Value() = CStr(Item.ShortCut)
            End If

            ' Every edit stamps lastTimeUsed with the current time and lastSessionUsed with
            ' _LastSavedSession, whether or not any other value changed.
            AttrNode = Attrs.GetNamedItem(KEY_LTU)
            If Not AttrNode Is Nothing Then AttrNode.Value = PrideTor.DateTime.GetNow(True)
            AttrNode = Attrs.GetNamedItem(KEY_LSU)
            If Not AttrNode Is Nothing Then AttrNode.Value = _LastSavedSession


        End Sub

        ''' <summary>
        ''' Element erstellen
        ''' </summary>
        ''' <param name="Name">Name</param>
        ''' <param name="CategoryID">GUID</param>
        ''' <param name="Color">Farbe</param>
        ''' <param name="ShortCut">Kurzbefehl</param>
        ''' <returns>Child-Element mit Attributen</returns>
        Private Function AddCategory(ByVal Name As String, ByRef CategoryID As String, ByVal Color As Integer, ByVal ShortCut As Integer) As System.Xml.XmlElement

            ' -2 is replaced by the stored defaults, color -1 and shortcut 0. Example: an item
            ' with Color -2 and ShortCut 5 is written as color="-1" keyboardShortcut="5".
            If Color = -2 Then Color = -1
            If ShortCut = -2 Then ShortCut = 0
            ' CategoryID is ByRef, so a generated GUID flows back to a writable argument, such as
            ' Item.CategoryID when called from Edit.
            If CategoryID.Length = 0 Then CategoryID = PrideTor.Misc.CreateGuidInBrackets

            Dim Ele As System.Xml.XmlElement = _Doc.CreateElement(NODE_NAME)
            ' Attributes are set in a fixed order. usageCount starts at 0, the per-module times
            ' get DEF_TIME, and lastTimeUsed and lastSessionUsed get the current time and session.
            Ele.SetAttribute(KEY_NS, "")
            Ele.SetAttribute(KEY_NAME, Name)
            Ele.SetAttribute(KEY_COLOR, CStr(Color))
            Ele.SetAttribute(KEY_KBD, CStr(ShortCut))
            Ele.SetAttribute(KEY_UCOUNT, "0")
            Ele.SetAttribute(KEY_LTUNOTE, DEF_TIME)
            Ele.SetAttribute(KEY_LTUJOURNAL, DEF_TIME)
            Ele.SetAttribute(KEY_LTUCONTACT, DEF_TIME)
            Ele.SetAttribute(KEY_LTUTASK, DEF_TIME)
            Ele.SetAttribute(KEY_LTUCAL, DEF_TIME)
            Ele.SetAttribute(KEY_LTUMAIL, DEF_TIME)
            Ele.SetAttribute(KEY_LTU, PrideTor.DateTime.GetNow(True))
            Ele.SetAttribute(KEY_LSU, _LastSavedSession)
            Ele.SetAttribute(KEY_GUID, CategoryID)

            Return Ele

        End Function

        ''' <summary>
        ''' Kategorie anhand des Namens suchen
        ''' </summary>
        ''' <param name="name">Name der Kategorie</param>
        ''' <returns>Element, Nothing wenn nicht vorhanden</returns>
        Private Function FindCategory(ByVal name As String) As System.Xml.XmlNode

            Dim Ele As System.Xml.XmlElement = Nothing
            Dim x As Integer

            ' Both sides are lowered with ToLower, and the first match in document order wins.
            ' _Childs must already be set by GetRootChilds, which Load does.
            name = name.ToLower()
            For x = 0 To _Childs.Count - 1
                Ele = CType(_Childs.Item(x), System.Xml.XmlElement)
                If GetXmlAttribute(Ele, KEY_NAME).ToLower() = name Then
                    Return Ele
                End If
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Attributwert ermitteln
        ''' </summary>
        ''' <param name="Ele">Element</param>
        ''' <param name="Name">Schlüssel des gesuchten Attributs</param>
        ''' <returns>Attributswert, "" wenn nicht vorhanden</returns>
        Private Function GetXmlAttribute(ByVal Ele As System.Xml.XmlElement, ByVal Name As String) As String

            ' Returns an empty string both for a null element and for a missing attribute, so
            ' callers cannot tell a missing attribute from an empty one.
            Dim Str As String = ""
            Dim Attr As System.Xml.XmlAttribute = Nothing
            Dim AttrColl As System.Xml.XmlAttributeCollection

            If Not Ele Is Nothing Then
                AttrColl = Ele.Attributes()
                Attr = CType(AttrColl.GetNamedItem(Name), System.Xml.XmlAttribute)
                If Not Attr Is Nothing Then
                    Str = Attr.Value
                End If
            End If

            Return Str

        End Function

        Private Sub GetRootChilds()

            Dim Nodes As System.Xml.XmlNodeList = Nothing
            Dim NodesLen As Integer
            Dim Node As System.Xml.XmlNode = Nothing
            Dim x As Integer

            ' Searches only the document's top-level nodes, skipping the XML declaration, for one
            ' named "categories" in any letter case. If none is found, _Root and _Childs stay
            ' Nothing as Load reset them.
            If Not _Doc Is Nothing Then
                Nodes = _Doc.ChildNodes
                If Not Nodes Is Nothing Then
                    NodesLen = Nodes.Count - 1
                    For x = 0 To NodesLen
                        Node = Nodes.Item(x)
                        If Node.Name.ToLower = ROOT_NAME Then
                            _Root = Node
                            _Childs = _Root.ChildNodes()
                            Exit For
                        End If
                    Next
                End If
            End If

        End Sub

        ''' <summary>
        ''' Doppelte Kategorien löschen
        ''' </summary>
        ''' <param name="RemovedDupes">Anzahl gelöschter Dupes</param>
        Private Sub RemoveDuplicates(ByRef RemovedDupes As Integer)

            Dim Cats As System.Xml.XmlNodeList = _Root.ChildNodes()
            Dim Ele As System.Xml.XmlElement = Nothing
            Dim Names As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection()
            Dim name As String = ""
            Dim x As Integer

            RemovedDupes = 0
            ' Walking backwards keeps the indexes still to be visited valid while nodes are
            ' removed from the live list. The last node of each name is kept and earlier ones go.
            ' Example: for children A, B, A, index 2 registers A, index 1 registers B and index 0
            ' is removed, leaving B, A and RemovedDupes 1.
            For x = _Childs.Count - 1 To 0 Step -1
                Ele = CType(Cats.Item(x), System.Xml.XmlElement)
                name = GetXmlAttribute(Ele, KEY_NAME)
                If Not Names.Contains(name) Then
                    Names.Add(name, name)
                Else
                    _Root.RemoveChild(Ele)
                    RemovedDupes += 1
                End If
            Next

        End Sub

        ''' <summary>
        ''' Kategorienliste
        ''' </summary>
        ''' <param name="List">Neue Kategorienliste</param>
        Friend Sub GetCategoryList(ByVal List As CategoryList)

            Dim Node As System.Xml.XmlElement = Nothing
            Dim x As Integer
            Dim Item As CategoryListItem = Nothing

            ' List is cleared first, so a document without a root yields an empty list rather than
            ' stale items.
            List.Clear()
            If _Childs Is Nothing Then
                Exit Sub
            End If

            Dim PrivateCats As CategoriesPrivate = ThisApp.Application.PrivateCategories

            For x = 0 To _Childs.Count - 1
                Node = CType(_Childs.Item(x), System.Xml.XmlElement)
                Item = New CategoryListItem()
                Item.Name = GetXmlAttribute(Node, KEY_NAME)
                Item.CategoryID = GetXmlAttribute(Node, KEY_GUID)
                ' Color and shortcut are parsed from the attribute text; a missing attribute
                ' reaches StringToInteger as an empty string.
                Item.Color = PrideTor.Convert.StringToInteger(GetXmlAttribute(Node, KEY_COLOR))
                Item.ShortCut = PrideTor.Convert.StringToInteger(GetXmlAttribute(Node, KEY_KBD))
                ' IsPrivate is not stored in the XML. It is derived from whether the application's
                ' private category list contains the same name.
                Item.IsPrivate = PrivateCats.ItemExists(Item.Name)
                List.Append(Item)
            Next

        End Sub

        Private Sub CreateFromOutlookCategories()

            Dim cat As Microsoft.Office.Interop.Outlook.Category = Nothing
            Dim cats As Microsoft.Office.Interop.Outlook.Categories = Nothing
            Dim Root As System.Xml.XmlElement = Nothing
            Dim Doc2 As System.Xml.XmlElement = Nothing
            Dim Attr As System.Xml.XmlAttribute = Nothing
            ' Resource 4804 is a format string. When the current folder is known it is filled with
            ' the store's display name and Exchange store type; otherwise it is logged
            ' unformatted. The Finally block logs it in both cases.
            Dim Text As String = ThisApp.GetResource(4804)

            Try
                Dim Expl As Microsoft.Office.Interop.Outlook.Explorer = PrideTor.Outlook.MsOutlook.ActiveExplorer()
                Dim Folder As Microsoft.Office.Interop.Outlook.Folder = PrideTor.Outlook.GetCurrentFolder(Expl)
                If Not Folder Is Nothing Then
                    Dim Store As Microsoft.Office.Interop.Outlook.Store = Folder.Store
                    Text = String.Format(Text, Store.DisplayName, Store.ExchangeStoreType.ToString)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            Finally
                PrideTor.Log.WriteMsg(Text)
            End Try

            ' A rebuilt list starts at session "1", which is written both to the root and into
            ' lastSessionUsed of every node added below.
            _LastSavedSession = "1"

            ' Xml-Document neu erstellen
            _Doc = New System.Xml.XmlDocument()

            _Doc.AppendChild(_Doc.CreateXmlDeclaration("1.0", "unicode", vbNullString))
            Root = _Doc.CreateElement(ROOT_NAME)
            ' The root attributes set here (default, lastSavedSession, lastSavedTime and xmlns)
            ' are the ones Load and Save read back and ParseXml reproduces.
            Root.SetAttribute("default", "Red Category")
            Root.SetAttribute("lastSavedSession", _LastSavedSession)
            Root.SetAttribute("lastSavedTime", PrideTor.DateTime.GetNow(True))
            Root.SetAttribute(KEY_NS, "CategoryList.xsd")
            Root = CType(_Doc.AppendChild(Root), System.Xml.XmlElement)

            ' Outlook-Category durchgehen
            cats = PrideTor.Outlook.MsSession.Categories
            If cats.Count <> 0 Then
                For i As Integer = 1 To cats.Count
                    cat = cats(i)
                    ' Outlook's color is stored decremented by one. Example: an Outlook category
                    ' with Color 8 is written as color="7"; the shortcut is copied unchanged.
                    Root.AppendChild(AddCategory(cat.Name, cat.CategoryID, cat.Color - 1, cat.ShortcutKey))
                Next i
            End If

        End Sub

    End Class

#End Region


#Region "Masterlist XML recovery"

    ''' <summary>
    ''' Fehlerbehafteter Xml-Code kann nur durch Stringsucherei wieder reproduziert werden
    ''' </summary>
    Private Class MasterlistRepairer

        ''' <summary>
        ''' _Data holds the damaged input, _NewData the rebuilt output with one character per slot,
        ''' and _pos the next free slot. None of these is reset, so each ParseXml call uses a new
        ''' instance, as GetDocument does.
        ''' </summary>
        Private _CategoryCount As Integer = 0

        Private _Data As String = ""
        Private _NewData() As String
        Private _pos As Integer = 0

        ''' <summary>
        ''' Überzähliges Wurzel-Endtag entfernen
        ''' </summary>
        ''' <param name="Data"></param>
        Friend Shared Sub RepairEndTag(ByRef Data As String)

            Const EndTag As String = "</categories>"
            ' Applies only when "</categories>" occurs at least twice, compared
            ' case-insensitively, and then cuts everything after the first occurrence. Example:
            ' "<categories>…</categories></categories>" keeps text up to the end of the first end
            ' tag. With zero or one occurrence, Data is unchanged.
            Dim Pos1 As Integer = Data.IndexOf(EndTag, StringComparison.OrdinalIgnoreCase)
            Dim Pos2 As Integer

            If Pos1 > -1 Then
                Pos2 = Data.IndexOf(EndTag, Pos1 + 1, StringComparison.OrdinalIgnoreCase)
                If Pos2 > -1 Then
                    Data = Data.Substring(0, Pos1 + EndTag.Length)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Xml mit Fehlern parsen und neu erstellen
        ''' </summary>
        ''' <param name="Data">Zeichen-Array</param>
        Friend Sub ParseXml(ByRef Data As String)

            Dim Pos1 As Integer
            Dim Pos2 As Integer
            Dim Find As String
            Dim NodeTag As String

            Dim PlcHldr As String = """"""
            Dim PlcHldrDateTime As String = """1601-01-01T00:00:00.000"""
            Dim PlcHldrZero As String = """0"""
            Dim PlcHldrMinusone As String = """-1"""

            Dim LPos As Integer
            Dim RPos As Integer

            ' The output buffer starts at the input length and grows in RedimNewData. Defaults
            ' written for missing attributes can make the output longer than the input.
            ReDim _NewData(Data.Length - 1)
            _Data = Data

            ' Root-Node suchen
            CopyString("<categories".ToCharArray())

            ' Gängige Root-Node-Attribute ermitteln
            LPos = 0
            ' Root attributes are searched across the whole input, so the first occurrence
            ' anywhere is taken. A missing one is replaced by a default: an empty default, session
            ' 0, or the current time.
            RPos = _Data.Length - 1
            Find = " default="
            ' GetAttributeRange returns the span from the space before the key to the closing
            ' quote. CopyRange therefore copies text such as ' default="Red"' verbatim, keeping
            ' the original value.
            If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                CopyRange(Pos1, Pos2)
            Else
                CopyString((Find & PlcHldr).ToCharArray())
            End If

            Find = " lastSavedSession="
            If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                CopyRange(Pos1, Pos2)
            Else
                CopyString((Find & PlcHldrZero).ToCharArray())
            End If

            Find = " lastSavedTime="
            If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                CopyRange(Pos1, Pos2)
            Else
                Find &= """"
                Find &= PrideTor.DateTime.GetNow(True)
                Find &= """"
                CopyString(Find.ToCharArray())
            End If

            ' The root start tag always ends with this fixed xmlns, whatever the input held.
            CopyString(" xmlns=""CategoryList.xsd"">".ToCharArray())

            ' Nodes kopieren
            NodeTag = "<category"
            ' "<categories" also begins with "<category", so the first hit is the root start tag.
            ' Its range ends at the first real category, and it is copied as a node only if a "
            ' name=" falls inside that range.
            LPos = _Data.IndexOf(NodeTag, 0)
            Do While LPos > -1
                ' GetNodeRange sets RPos to the end of this node: its "/>" or, if sooner, the
                ' start of the next "<category". All attribute searches below are limited to
                ' LPos..RPos.
                GetNodeRange(LPos, RPos)
                Find = " name="
                ' A node without a name attribute in its range is dropped entirely; _CategoryCount
                ' counts only copied nodes.
                If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                    _CategoryCount += 1
                    ' Copies the original "<category" text, then rewrites every known attribute in
                    ' a fixed order. Unknown attributes and anything else inside the node are
                    ' discarded.
                    CopyRange(LPos, LPos + NodeTag.Length - 1)

                    ' Attribute existieren oft du enthalten fehlerhafte Anzahlen eingeschlossener Attribute, deshalb werden
                    ' sie hier nochmal neu sortiert gespeichert
                    Find = " xmlns="
                    CopyString((Find & PlcHldr).ToCharArray())

                    ' renameOnFirstUse is kept when present but, unlike the other attributes, gets
                    ' no default when absent.
                    Find = " renameOnFirstUse="
                    If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                        CopyRange(Pos1, Pos2)
                    End If

                    Find = " usageCount="
                    If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                        CopyRange(Pos1, Pos2)
                    Else
                        CopyString((Find & PlcHldrZero).ToCharArray())
                    End If

                    Find = " name="
                    If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                        CopyRange(Pos1, Pos2)
                    Else
                        CopyString((Find & PlcHldr).ToCharArray())
                    End If

                    Find = " color="
                    If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                        CopyRange(Pos1, Pos2)
                    Else
                        CopyString((Find & PlcHldrMinusone).ToCharArray())
                    End If

                    Find = " keyboardShortcut="
                    If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                        CopyRange(Pos1, Pos2)
                    Else
                        CopyString((Find & PlcHldrZero).ToCharArray())
                    End If

                    Find = " lastTimeUsedNotes="
                    If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                        CopyRange(Pos1, Pos2)
                    Else
                        CopyString((Find & PlcHldrDateTime).ToCharArray())
                    End If

                    Find = " lastTimeUsedJournal="
                    If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                        CopyRange(Pos1, Pos2)
                    Else
                        CopyString((Find & PlcHldrDateTime).ToCharArray())
                    End If

                    Find = " lastTimeUsedContacts="
                    If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                        CopyRange(Pos1, Pos2)
                    Else
                        CopyString((Find & PlcHldrDateTime).ToCharArray())
                    End If

                    Find = " lastTimeUsedTasks="
                    If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                        CopyRange(Pos1, Pos2)
                    Else
                        CopyString((Find & PlcHldrDateTime).ToCharArray())
                    End If

                    Find = " lastTimeUsedCalendar="
                    If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                        CopyRange(Pos1, Pos2)
                    Else
                        CopyString((Find & PlcHldrDateTime).ToCharArray())
                    End If

                    Find = " lastTimeUsedMail="
                    If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                        CopyRange(Pos1, Pos2)
                    Else
                        CopyString((Find & PlcHldrDateTime).ToCharArray())
                    End If

                    ' The trailing "=" in each key keeps " lastTimeUsed=" from matching "
                    ' lastTimeUsedNotes=" and the other longer names.
                    Find = " lastTimeUsed="
                    If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                        CopyRange(Pos1, Pos2)
                    Else
                        CopyString((Find & PlcHldrDateTime).ToCharArray())
                    End If

                    Find = " lastSessionUsed="
                    If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                        CopyRange(Pos1, Pos2)
                    Else
                        CopyString((Find & PlcHldrZero).ToCharArray())
                    End If

                    ' A missing guid gets a new value from CreateGuidInBrackets, so each rebuilt
                    ' node carries a guid.
                    Find = " guid="
                    If GetAttributeRange(Find, LPos, RPos, Pos1, Pos2) Then
                        CopyRange(Pos1, Pos2)
                    Else
                        CopyString((Find & PrideTor.Misc.CreateGuidInBrackets()).ToCharArray())
                    End If

                    ' Every rebuilt node is closed as an empty element, so any child content of
                    ' the original node is lost.
                    CopyString(" />".ToCharArray())
                End If
                ' The next search starts at RPos. When RPos is the start of the following node,
                ' that node is found right there.
                LPos = _Data.IndexOf(NodeTag, RPos)
            Loop

            CopyString("</categories>".ToCharArray())
            ' Trims the buffer to the characters actually written, then joins them and returns the
            ' result through the ByRef Data.
            ReDim Preserve _NewData(_pos - 1)
            Data = String.Concat(_NewData)

        End Sub

        Private Sub RedimNewData(ByVal SpaceNeeded As Integer)

            ' Grows the buffer by one input length when the next write would pass its end.
            ' Example: for a 100-character input, a write needing slot 100 enlarges the buffer to
            ' 200 slots.
            If _pos + SpaceNeeded > _NewData.Length Then ReDim Preserve _NewData(_NewData.Length + _Data.Length - 1)

        End Sub

        ''' <summary>
        ''' String kopieren
        ''' </summary>
        ''' <param name="b">Kopierter String</param>
        Private Sub CopyString(ByVal b() As Char)

            Dim x As Integer

            RedimNewData(b.Length)

            For x = 0 To b.Length - 1
                _NewData(_pos) = b(x)
                _pos += 1
            Next

        End Sub

        ''' <summary>
        ''' Kopieren
        ''' </summary>
        ''' <param name="p1"></param>
        ''' <param name="p2"></param>
        Private Sub CopyRange(ByVal p1 As Integer, ByVal p2 As Integer)

            Dim x As Integer

            ' Copies _Data(p1) through _Data(p2) inclusive, so p2 must point at the closing quote,
            ' as GetAttributeRange returns it.
            RedimNewData(p2 - p1 + 1)

            For x = p1 To p2
                _NewData(_pos) = _Data(x)
                _pos += 1
            Next

        End Sub

        ''' <summary>
        ''' Node-Bereich
        ''' </summary>
        ''' <param name="LBorder">Startposition der Node</param>
        ''' <param name="RBorder">Endposition der Node</param>
        Private Sub GetNodeRange(ByVal LBorder As Integer, ByRef RBorder As Integer)

            Dim EndPos1 As Integer
            Dim StartPos1 As Integer

            ' The next "<category" is searched from LBorder + 1 so the current tag itself is not
            ' found. If neither marker follows, the node runs to the end of the input.
            EndPos1 = _Data.IndexOf("/>", LBorder)
            StartPos1 = _Data.IndexOf("<category", LBorder + 1)
            If EndPos1 > -1 Then
                RBorder = EndPos1
                If StartPos1 > -1 AndAlso StartPos1 < EndPos1 Then
                    RBorder = StartPos1
                End If
            Else
                If StartPos1 > -1 Then
                    RBorder = StartPos1
                Else
                    RBorder = _Data.Length
                End If
            End If

        End Sub

        ''' <summary>
        ''' Attribut suchen
        ''' </summary>
        ''' <param name="Find">Zu suchendes Element</param>
        ''' <param name="LBorder">Linke Grenze für Suche</param>
        ''' <param name="RBorder">Rechte Grenze für Suche</param>
        ''' <param name="p1">Ergebnisse: Wo genau in _data beginnt Element?</param>
        ''' <param name="p2">Ergebnisse: Wo genau in _data endet Element?</param>
        ''' <returns></returns>
        Private Function GetAttributeRange(ByVal Find As String, ByVal LBorder As Integer, ByVal RBorder As Integer, _
                                            ByRef p1 As Integer, ByRef p2 As Integer) As Boolean

            ' The key is matched case-insensitively from LBorder; a hit past RBorder belongs to a
            ' later node and is rejected. Example: in '<category name="Red" />' the key " name="
            ' starts at 9, the quotes are at 15 and 19, and 9..19 is returned.
            p1 = _Data.IndexOf(Find, LBorder, StringComparison.OrdinalIgnoreCase)
            If p1 > RBorder OrElse p1 = -1 Then
                Return False
            End If

            Find = """"
            ' Find now holds a single quote character. The opening quote is searched from one past
            ' the key start, and the closing quote from one past the opening one. Both must lie
            ' within RBorder; otherwise the attribute counts as missing.
            p2 = _Data.IndexOf(Find, p1 + Find.Length, StringComparison.OrdinalIgnoreCase)
            If p2 > RBorder OrElse p2 = -1 Then
                Return False
            End If

            p2 = _Data.IndexOf(Find, p2 + 1, StringComparison.OrdinalIgnoreCase)
            If p2 > RBorder OrElse p2 = -1 Then
                Return False
            End If

            Return True

        End Function

    End Class


#End Region


#Region "Masterlist retrieval from CalendarModule"


    Private Class MasterlistMessage

        ''' <summary>
        ''' The hidden item is found by this subject text, both through Items.Item and in the table
        ''' filter.
        ''' </summary>
        Private Const MSG_SUBJECT = "IPM.Configuration.CategoryList"

        ''' <summary>
        ''' These shared fields are a cache common to all instances: the last parsed document, the
        ''' modification time it was read or saved at, the corruption flag, and the encoding
        ''' detected on the last read, which is reused when writing.
        ''' </summary>
        Private Shared _Encoding As System.Text.Encoding
        Private Shared _IsCorrupt As Boolean
        Private Shared _LastModificationTime As Nullable(Of DateTime) = Nothing
        Private Shared _Doc As Object = Nothing

        ''' <summary>
        ''' Synchronisationsliste abholen
        ''' </summary>
        ''' <param name="newDocReturned">true, wenn die Datei neu eingelesen wurde</param>
        ''' <param name="triedRepair">true, wenn die Datei fehlerhaft war und repariert wurde</param>
        ''' <returns>Xml-Dokument</returns>
        Friend Function GetDocument(ByRef newDocReturned As Boolean, ByRef triedRepair As Boolean) As System.Xml.XmlDocument

            Dim back As Boolean = False
            Dim Items As Redemption.RDOItems = Nothing
            Dim Message As Redemption.RDOMail = Nothing
            Dim LastModificationTime As Nullable(Of DateTime) = Nothing
            Dim Xml As String = ""
            Dim BackupFile As String
            Dim ReturnDoc As System.Xml.XmlDocument = Nothing
            Dim LoadSuccess As Boolean = False
            Dim LoadedDoc As System.Xml.XmlDocument = Nothing

            ' Both flags start False and stay False when the cached document is reused.
            newDocReturned = False
            triedRepair = False

            ' Bei bereits geöffnetem Doc nur Modificationtime anfragen
            If _LastModificationTime.HasValue Then
                Try
                    getHiddenMessageModificationTime(LastModificationTime, Items)
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try

                If LastModificationTime.HasValue Then
                    If _LastModificationTime = LastModificationTime Then
                        ReturnDoc = CType(_Doc, System.Xml.XmlDocument)
                    End If
                End If
            End If

            ' On a cache miss, a changed item or a failed query, the cache is emptied and the
            ' corruption flag cleared before reading anew.
            If ReturnDoc Is Nothing Then
                Try
                Finally
                    Interlocked.Exchange(_Doc, Nothing)
                    Interlocked.Exchange(_LastModificationTime, Nothing)
                    Interlocked.Exchange(_IsCorrupt, False)
                End Try
                Try
                    Message = GetHiddenMessage(False, Items)
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try

                Try
                    ' A missing hidden item is not treated as corruption: ReturnDoc stays Nothing
                    ' and the flag remains cleared, so MasterlistXml.Load builds a new list from
                    ' Outlook.
                    If Message Is Nothing Then
                        PrideTor.Log.WriteMsg("Keine MCL in OL")
                    Else

                        Try
                            ' The XML is stored as bytes in PR_ROAMING_XMLSTREAM. A byte order
                            ' mark sets the encoding and is stripped; otherwise UTF-8 is assumed.
                            ' Either way, the encoding is kept for the next write.
                            Dim tmp = Message.Fields(Redemption.MAPITags.PR_ROAMING_XMLSTREAM)
                            Dim data = PrideTor.Convert.ObjToByte(CType(tmp, Object()))
                            _Encoding = PrideTor.Convert.DetectEncodingFromBom(data)
                            If Not _Encoding Is Nothing Then
                                PrideTor.Log.WriteMsg("BOM in MCL gefunden: " & _Encoding.EncodingName)
                                data = PrideTor.Convert.RemoveBom(data, _Encoding)
                            Else
                                If _Encoding Is Nothing Then
                                    _Encoding = New System.Text.UTF8Encoding()
                                End If
                            End If
                            Xml = _Encoding.GetString(data)
                        Catch ex As Exception
                            PrideTor.Log.WriteMsg(ex)
                        End Try

                        ' An empty or unreadable stream skips parsing. LoadSuccess stays False, so
                        ' Nothing is returned and the list is marked corrupt.
                        If Xml.Length() <> 0 Then
                            Try
                                LoadedDoc = New System.Xml.XmlDocument()
                                LoadedDoc.LoadXml(Xml)
                                LoadSuccess = True
                                Try
                                Finally
                                    ' The cache takes the parsed document together with the item's
                                    ' modification time.
                                    Interlocked.Exchange(_Doc, LoadedDoc)
                                    Interlocked.Exchange(_LastModificationTime, Message.LastModificationTime)
                                End Try
                            Catch ex As Exception
                                PrideTor.Log.WriteMsg(ex)

                                'Backup
                                BackupFile = BackupMasterlist(Xml, Message)
                                PrideTor.Log.WriteMsg("Backup: " & BackupFile)

                                'Repair
                                triedRepair = True
                                ' First repair: cut a duplicated root end tag and parse again.
                                ' Each successful repair is written back through Save, which also
                                ' refreshes the cache.
                                Try
                                    MasterlistRepairer.RepairEndTag(Xml)
                                    LoadedDoc.LoadXml(Xml)
                                    LoadSuccess = True
                                    Save(LoadedDoc)
                                Catch ex2 As Exception
                                    PrideTor.Log.WriteMsg("Repair 1 failed")
                                    PrideTor.Log.WriteMsg(ex2)
                                    Try
                                        ' Second repair: rebuild the whole text by string search
                                        ' and parse the result. If this also fails, LoadSuccess
                                        ' stays False.
                                        Dim Rep As MasterlistRepairer = New MasterlistRepairer()
                                        Rep.ParseXml(Xml)
                                        LoadedDoc.LoadXml(Xml)
                                        LoadSuccess = True
                                        Save(LoadedDoc)
                                    Catch ex21 As Exception
                                        PrideTor.Log.WriteMsg("Repair 2 failed")
                                        PrideTor.Log.WriteMsg(ex21)
                                    End Try
                                End Try
                            End Try
                        End If

                        If LoadSuccess Then
                            newDocReturned = True
                            ' The returned document comes from the cache, which the direct load or
                            ' Save on the repair paths has just filled.
                            ReturnDoc = CType(_Doc, System.Xml.XmlDocument)
                        Else
                            ' Reached only when the item exists but its text was empty or could
                            ' not be parsed even after both repairs; this sets the flag that
                            ' Masterlist.IsCorrupt reports.
                            ReturnDoc = Nothing
                            Try
                            Finally
                                Interlocked.Exchange(_IsCorrupt, True)
                            End Try
                        End If

                    End If

                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try

            End If

            If Not ReturnDoc Is Nothing Then
                ' Callers get a clone, so their edits never alter the cached document.
                ReturnDoc = CType(ReturnDoc.Clone(), System.Xml.XmlDocument)
            End If
            Return ReturnDoc

        End Function

        ''' <summary>
        ''' Xml speichern
        ''' </summary>
        Friend WriteOnly Property Document() As System.Xml.XmlDocument
            Set(ByVal value As System.Xml.XmlDocument)
                If Not value Is Nothing Then
                    ' The document is first reparsed from its text only to log a parse problem;
                    ' saving goes ahead either way. The save works on a clone, so the caller's
                    ' document and the cache stay separate.
                    DebugDocument(value, New System.Diagnostics.StackFrame(True))
                    Dim doc As System.Xml.XmlDocument = CType(value.Clone(), System.Xml.XmlDocument)
                    Save(doc)
                End If
            End Set
        End Property

        Private Sub DebugDocument(ByVal doc As System.Xml.XmlDocument, ByVal sf As System.Diagnostics.StackFrame)

            Try

                Dim Message As String = ""
                Dim newDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument()
                If doc Is Nothing Then
                    Message = "xml null"
                Else
                    Try
                        ' Round-trips InnerXml through a new XmlDocument. Only a failure is
                        ' logged, with the caller's stack frame and any inner exception message.
                        newDoc.LoadXml(doc.InnerXml)
                    Catch ex As Exception
                        Message = "doc control: xml ungültig: " + ex.Message
                        If Not ex.InnerException Is Nothing Then
                            Message = Message + vbCrLf + ex.InnerException.Message
                        End If
                        PrideTor.Log.WriteMsg(sf, Message)
                    End Try
                End If

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try


        End Sub

        Private Sub DebugHiddenMessage(ByVal sf As System.Diagnostics.StackFrame)

            Try

                ' Rereads the stream just saved, decodes it the same way as GetDocument and logs
                ' if it does not parse. All errors are logged and swallowed, so this never affects
                ' the outcome of Save.
                Dim Message As Redemption.RDOMail = GetHiddenMessage(False, Nothing)

                ' Daten in Xml konvertieren
                Dim data As Object = Message.Fields(Redemption.MAPITags.PR_ROAMING_XMLSTREAM)
                Dim d As Byte() = PrideTor.Convert.ObjToByte(CType(data, Object()))
                Dim encoding As System.Text.Encoding = PrideTor.Convert.DetectEncodingFromBom(d)
                If Not encoding Is Nothing Then
                    PrideTor.Log.WriteMsg("RDO control: BOM in MCL gefunden: " & encoding.EncodingName)
                    d = PrideTor.Convert.RemoveBom(d, encoding)
                Else
                    If encoding Is Nothing Then
                        encoding = New System.Text.UTF8Encoding()
                    End If
                End If

                Dim textData As String = encoding.GetString(d)
                ' Offline-Kategorienliste in Xml-Document parsen
                Dim doc As New System.Xml.XmlDocument()
                Dim Loadsuccess As String = ""
                Try
                    doc.LoadXml(textData)
                Catch ex As Exception
                    Loadsuccess = "xml ungültig: " + ex.Message
                    If Not ex.InnerException Is Nothing Then
                        Loadsuccess = Loadsuccess + vbCrLf + ex.InnerException.Message
                    End If
                    PrideTor.Log.WriteMsg(sf, Loadsuccess)
                End Try

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try


        End Sub

        Friend Shared ReadOnly Property IsCorrupt As Boolean
            Get
                Return _IsCorrupt
            End Get
        End Property

        ''' <summary>
        ''' Gibt Infos über letzte Änderungszeiten der Message zurück
        ''' </summary>
        ''' <param name="LastModificationTime">Zeit der letzten Änderung</param>
        ''' <param name="Items">Hidden Items des Kalenderdefaultordners, wird als Parameter rausgegeben, damit sie nicht nochmal ermittelt werden müssen</param>
        ''' <remarks>
        ''' Folder.LastModificationTime eignet sich nicht, weil kaum geändert, dann aber nervig. Vielleicht über Berechtigungen,
        ''' das wäre aber wahrscheinlich sehr gefährlich
        ''' </remarks>
        Private Sub getHiddenMessageModificationTime(ByRef LastModificationTime As Nullable(Of DateTime), _
                                                    ByRef Items As Redemption.RDOItems)

            Dim dummy As Object() = Nothing
            LastModificationTime = Nothing
            ' Items is assigned before the table query, so GetDocument still receives it if a
            ' later step throws.
            Dim Session As Redemption.RDOSession = PrideTor.Dimdo.Session
            Dim Folder As Redemption.RDOFolder = Session.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderCalendar)
            Items = Folder.HiddenItems()
            ' A MAPI table over the hidden items is restricted so the given property tag equals
            ' MSG_SUBJECT, and only the PR_FtCn column of the first row is read.
            Dim Table As Redemption.MAPITable = PrideTor.Dimdo.CreateMapiTable(Items.RawTable())
            Dim f As Redemption.TableFilter = Table.Filter
            f.Clear()
            Dim p As Redemption.RestrictionProperty = CType(f.SetKind(Redemption.RestrictionKind.RES_PROPERTY), Redemption.RestrictionProperty)
            ' Artikel nach Subject filtern
            p.ulPropTag = &H37001F
            p.relop = Redemption.PropsRelop.RELOP_EQ
            p.lpProp = MSG_SUBJECT
            f.Restrict()
            ' Modificationtime abfragen
            ReDim dummy(0)
            dummy(0) = Redemption.MAPITags.PR_FtCn
            Table.Columns() = dummy
            Table.GoToFirst()
            Dim Arr As Object = Table.GetRow()
            ' No matching row leaves LastModificationTime Nothing, which makes GetDocument reload.
            ' A found value is converted from GMT to local time before it is compared with the
            ' cached time.
            If Not Arr Is Nothing Then
                LastModificationTime = Arr(0)
                LastModificationTime = PrideTor.Dimdo.Utils.HrGMTToLocal(CType(LastModificationTime, DateTime))
            End If

        End Sub

        ''' <summary>
        ''' In OL-Offline-Ordner die Kategorienliste suchen
        ''' </summary>
        ''' <param name="CreateIfDoesNotExist">Anlegen, wenn nicht vorhanden</param>
        ''' <param name="Items">Hidden Items des Kalenderdefaultordners, wenn schon bekannt, als Parameter weitergegeben</param>
        ''' <returns>CategoryList oder Nothing, wenn nicht vorhanden</returns>
        Private Function GetHiddenMessage(ByVal CreateIfDoesNotExist As Boolean, ByVal Items As Redemption.RDOItems) As Redemption.RDOMail

            Dim Message As Redemption.RDOMail
            Dim Folder As Redemption.RDOFolder
            Dim Session As Redemption.RDOSession
            ' Items supplied by the caller skip the folder lookup.
            If Items Is Nothing Then
                Session = PrideTor.Dimdo.Session
                Folder = Session.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderCalendar)
                Items = Folder.HiddenItems()
            End If

            Message = Items.Item(MSG_SUBJECT)
            ' Only Save asks for creation. A new item gets the subject and an integer property set
            ' to 2, and is saved at once.
            If Message Is Nothing AndAlso CreateIfDoesNotExist Then
                Message = CType(Items, Redemption.IRDOItems).Add(MSG_SUBJECT)
                Message.Subject = MSG_SUBJECT
                CType(Message, Redemption.IRDOMail).Fields(&H7C060003) = 2
                Message.Save()
            End If

            Return Message

        End Function

        ''' <summary>
        ''' Alte Roaming-Masterlist als txt- und msg-Datei speichern
        ''' </summary>
        ''' <param name="Data">Masterlist-Rohdaten</param>
        ''' <param name="Message">Offline-Kategorienliste-Message-Object</param>
        ''' <returns>Pfad zur gespeicherten Datei</returns>
        ''' <remarks>
        ''' Namen: BackupMasterlist in UserAppData\Backups mit Timestamp kennzeichnen, bei vorhandener Datei fortlaufend nummerieren
        ''' BackupMasterlist_2009-09-10-10-15   .txt/msg
        ''' BackupMasterlist_2009-09-10-10-15_1 .txt
        ''' </remarks>
        Private Function BackupMasterlist(ByVal Data As String, ByVal Message As Redemption.RDOMail) As String

            Try
                ' Ordner anlegen
                Dim BackupFolderName As String = PrideTor.Folder.GetFolderUserAppData() & "Backups\"
                Dim VBODir As PrideTor.Directory = New PrideTor.Directory(BackupFolderName)
                VBODir.Create()

                ' Ablegen
                Dim BackupFilename As String = BackupFolderName & "BackupMasterlist_" & PrideTor.Convert.DateTimeToString(Now(), "yyyy-MM-dd-HH-mm")
                Dim TargetFilePath As String = BackupFilename & ".txt"
                Dim VbofFile As PrideTor.File = New PrideTor.File(TargetFilePath)

                Dim x As Integer = 0
                Do While VbofFile.Exists
                    x += 1
                    TargetFilePath = BackupFilename & "_" & CStr(x) & ".txt"
                    If x = 61 Then
                        Return ""
                    End If
                    VbofFile = New PrideTor.File(TargetFilePath)
                Loop

                VbofFile.Write(Data, False)
                ' The .msg copy always uses the unnumbered name, whichever text name was chosen.
                CType(Message, Redemption.IRDOMail).SaveAs(BackupFilename & ".msg", Redemption.rdoSaveAsType.olMSGUnicode)

                Return TargetFilePath
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
            ' Any failure is logged and yields an empty string; GetDocument only logs the returned
            ' path.
            Return ""

        End Function

        ''' <summary>
        ''' Masterlist aktualisieren
        ''' </summary>
        ''' <param name="newDoc">Zu ersetzendes Document</param>
        Private Sub Save(ByVal newDoc As System.Xml.XmlDocument)

            DebugDocument(newDoc, New System.Diagnostics.StackFrame(True))
            ' Creates the hidden item if it is missing. The text is encoded with the encoding
            ' detected on the last read, or with UTF-8, and any BOM is removed before it is
            ' stored.
            Dim Message As Redemption.RDOMail = GetHiddenMessage(True, Nothing)
            Dim Text As Byte()
            If _Encoding Is Nothing Then
                _Encoding = New System.Text.UTF8Encoding()
            End If
            Text = _Encoding.GetBytes(newDoc.InnerXml)
            Text = PrideTor.Convert.RemoveBom(Text, _Encoding)
            CType(Message, Redemption.IRDOMail).Fields(Redemption.MAPITags.PR_ROAMING_XMLSTREAM) = Text
            Message.Save()
            ' After writing, the stored stream is reread only to log parse problems.
            DebugHiddenMessage(New System.Diagnostics.StackFrame(True))

            Try
            Finally
                ' The saved document and the item's new modification time become the cache, so the
                ' next GetDocument reuses them while the item is unchanged. The corruption flag is
                ' cleared.
                Interlocked.Exchange(_Doc, newDoc)
                Interlocked.Exchange(_LastModificationTime, Message.LastModificationTime)
                Interlocked.Exchange(_IsCorrupt, False)
            End Try

        End Sub

    End Class

#End Region

End Class
