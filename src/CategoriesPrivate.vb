''' <summary>
''' Keeps a semicolon-separated set of unique category names that are marked private, and stores it
''' in a text file in the user's application data folder. Load clears the list first. If the license
''' feature check returns -1, Load stops there and the list stays empty; otherwise it reads the file
''' when the file exists. Save writes the trimmed list, subject to the same check. Add, Remove and
''' Clear set Changed only when the list actually changes, and Load and Save reset it, so Changed
''' marks unsaved edits.
''' </summary>
Friend Class CategoriesPrivate
  Private _List As New PrideTor.DataListUnique(";")
  Private Const PRIVATE_CATS_NAME As String = "PrivateCategories.txt"

  Friend Sub Update(ByVal Name As String, ByVal IsPrivate As Boolean)
    ' An empty name is ignored, so neither Add nor Remove runs for it.
    If Name.Length > 0 Then
      If IsPrivate Then
        Add(Name)
      Else
        Remove(Name)
      End If
    End If
  End Sub

  Friend Sub Add(ByVal Name As String)

    If _List.Add(Name) Then
      Changed = True
    End If
  End Sub

  Friend Sub Load()
    Dim f As PrideTor.File
    Dim FileName As String

    ' Clearing comes before the license check, so a failed check leaves no stale names loaded.
    Clear()

    If PrideTorLicense.License.FeatureStatus(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, True, Nothing) = -1 Then
      Exit Sub
    End If

    'Revision: Store PrivateCategories.txt in under the AppData folder
    FileName = PrideTor.Folder.GetFolderUserAppData() & PRIVATE_CATS_NAME
    f = New PrideTor.File(FileName)
    If f.Exists Then
      _List.Data = f.Read(True)
    End If

    ' Clear may have set Changed; it is reset because the freshly read content matches the file.
    Changed = False
  End Sub

  Friend Sub Save()
    Dim f As PrideTor.File
    Dim File As String

    If PrideTorLicense.License.FeatureStatus(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, True, Nothing) = -1 Then
      Exit Sub
    End If
    'Revision: Store PrivateCategories.txt in under the AppData folder.
    File = PrideTor.Folder.GetFolderUserAppData() & PRIVATE_CATS_NAME
    f = New PrideTor.File(File)
    f.Write(_List.DataTrimmed, False)

    Changed = False
  End Sub

  Friend Sub Clear()
    If _List.Count > 0 Then
      _List.Clear()
      Changed = True
    End If
  End Sub

  Friend ReadOnly Property Count() As Integer
    Get
      Return _List.Count
    End Get
  End Property

  Default Friend ReadOnly Property Item(ByVal index As Integer) As String
    Get
      ' With 3 names, index 3 returns an item and index 4 returns Nothing.
      If _List.Count >= index Then
        Return _List.Item(index)
      Else
        Return Nothing
      End If
    End Get
  End Property

  Friend Function ItemExists(ByVal key As String) As Boolean
    Return _List(key)
  End Function

  Friend Sub Remove(ByVal key As String)
    If _List(key) Then
      _List.Remove(key)
      Changed = True
    End If
  End Sub

  ''' <summary>
  ''' The flag lives in the underlying list, so its own changes are reflected here too.
  ''' </summary>
  Friend Property Changed() As Boolean
    Get
      Return _List.Changed
    End Get
    Set(ByVal NewValue As Boolean)
      _List.Changed = NewValue
    End Set
  End Property

End Class
