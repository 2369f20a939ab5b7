' Builds an Outlook view filter on the item Keywords (categories) property and shows it through a
' dedicated view named by FILTER_NAME. Apply turns CategoryNames, Restriction and Join into a DASL
' filter string, reuses or creates that view on the current folder, and applies it. ResetFilter
' clears the filter again and switches back to the view remembered for the folder. ViewSwitch
' records the last non-filter view name for each folder EntryID in _Views; when the dedicated view
' becomes current, it reads Join and Restriction back from the view's filter and notifies the
' parent's QCCtrl. While Apply and ResetFilter change views, _ignoreEvent is True, so ViewSwitch
' skips the read-back and the notification.
Imports Outlook = Microsoft.Office.Interop.Outlook

Friend Class ViewFilter
	''' <summary>
	''' Remembers, for one folder identified by EntryID, the name of the view that was current
	''' before the filter view, so ResetFilter can return to it.
	''' </summary>
	Private Class View
		Friend EntryID As String = ""
		Friend Name As String = ""

		Friend Sub New(ByVal ID As String)
			Try
				EntryID = ID
			Catch ex As Exception
				PrideTor.Log.WriteMsg(ex)
			End Try
		End Sub
	End Class
	''' <summary>
	''' View entries keyed by folder EntryID; only ViewSwitch adds to it and only ResetFilter reads
	''' from it.
	''' </summary>
	Private _Views As New Collection
	Private _parent As ThisApp.Explorer
	Private _isMyView As Boolean
	Private _isFilterSet As Boolean
	''' <summary>
	''' True while this class itself changes or applies a view, so ViewSwitch leaves the settings
	''' and the QCCtrl alone.
	''' </summary>
	Private _ignoreEvent As Boolean
	Private Const FILTER_NAME As String = "PrideTorCategories"
	''' <summary>
	''' These strings match what Apply writes, and GetFilterSetting searches a stored filter for
	''' them to recover the Restriction.
	''' </summary>
	Private Const CONDITION_EMPTY As String = "(""urn:schemas-microsoft-com:office:office#Keywords"" IS NULL)"
	Private Const CONDITION_NOT_EMPTY As String = "NOT(""urn:schemas-microsoft-com:office:office#Keywords"" IS NULL)"
	Private Const CONDITION_EQUAL As String = "(""urn:schemas-microsoft-com:office:office#Keywords"" = '"
	Private Const CONDITION_UNEQUAL As String = "(""urn:schemas-microsoft-com:office:office#Keywords"" <> '"
	Private Const CONDITION_NOT_LIKE As String = "NOT(""urn:schemas-microsoft-com:office:office#Keywords"" LIKE '"

	Friend ReadOnly Property isFilterSet() As Boolean
		Get
			Return _isFilterSet
		End Get
	End Property
	Friend ReadOnly Property isMyView() As Boolean
		Get
			Return _isMyView
		End Get
	End Property
	Friend Enum JoinSetting
		JoinAND = 0
		JoinOR = 1
	End Enum
	Private _Join As JoinSetting = JoinSetting.JoinAND
	Friend Property Join() As JoinSetting
		Get
			Return _Join
		End Get
		Set(ByVal Value As JoinSetting)
			_Join = Value
		End Set
	End Property
	Friend Enum RestrictSetting
		Equal = 0
		Unequal = 1
		ContainsNot = 2
		Empty = 3
		NotEmpty = 4
	End Enum
	Private _Restriction As RestrictSetting = RestrictSetting.Equal
	Friend Property Restriction() As RestrictSetting
		Get
			Return _Restriction
		End Get
		Set(ByVal Value As RestrictSetting)
			_Restriction = Value
		End Set
	End Property
	''' <summary>
	''' Apply turns each name into one Keywords term, and ResetFilter clears the list once it could
	''' read the current view.
	''' </summary>
	Private _CategoryNames As New PrideTor.DataListUnique(";")
	Friend ReadOnly Property CategoryNames() As PrideTor.DataListUnique
		Get
			Return _CategoryNames
		End Get
	End Property

	Friend Sub Apply()
		Dim Folder As Outlook.Folder = Nothing
		Dim CurrentView As Outlook.View = Nothing

		Dim NewView As Outlook.View = Nothing
		Dim Filter As String = ""
		Dim i As Integer
		Dim SingleFilter As String = ""
		Dim Template As String
		Try
			' Both flags are cleared first, so they stay False when the current view can't be read
			' or no filter string results.
			_isFilterSet = False
			_isMyView = False
			Dim ViewSaved As Boolean = GetCurrentView(Folder, CurrentView)
			If ViewSaved Then
				'View on folder
				Select Case _Restriction
					Case RestrictSetting.Empty
						Filter = CONDITION_EMPTY
					Case RestrictSetting.NotEmpty
						Filter = CONDITION_NOT_EMPTY
					Case Else
						' With no category names the filter stays empty, and nothing below is
						' applied.
						If CategoryNames.Count <> 0 Then
							'Category list
							Template = "{0}(""urn:schemas-microsoft-com:office:office#Keywords"" {1} '{2}')"
							For i = 1 To CategoryNames.Count
								SingleFilter = CategoryNames.Item(i)
								' Single quotes are doubled for the DASL string literal. Example:
								' names A and B's with Equal and JoinOR give ("...#Keywords" =
								' 'A') OR ("...#Keywords" = 'B''s').
								SingleFilter = SingleFilter.Replace("'", "''")
								Select Case _Restriction
									Case RestrictSetting.Equal
										Filter &= String.Format(Template, "", "=", SingleFilter)
									Case RestrictSetting.Unequal
										Filter &= String.Format(Template, "", "<>", SingleFilter)
									Case RestrictSetting.ContainsNot
										Filter &= String.Format(Template, "NOT", "LIKE", SingleFilter)
								End Select
								If i < CategoryNames.Count Then
									If _Join = JoinSetting.JoinAND Then
										Filter &= " AND "
									Else
										Filter &= " OR "
									End If
								End If
							Next
						Else
							Filter = ""
						End If
				End Select

				'-------- BEGIN FILTER --------------------------------------------------------------
				If Filter.Length > 0 Then
					If CurrentView IsNot Nothing AndAlso CurrentView.Name.ToLower = FILTER_NAME.ToLower Then
						_isMyView = True
					Else
						_isMyView = False
					End If
					If _isMyView Then
						NewView = CurrentView
					Else
						' When the named view lookup yields Nothing, the current view is copied
						' under FILTER_NAME for all folders of this type and saved, so other
						' folders of that type find it by name.
						NewView = Folder.Views(FILTER_NAME)
						If NewView Is Nothing Then
							NewView = CurrentView.Copy(FILTER_NAME, Outlook.OlViewSaveOption.olViewSaveOptionAllFoldersOfType)
							NewView.Save()
						End If
					End If
					' Set before the filter is changed and applied, because applying can switch
					' views and ViewSwitch must not read settings back or notify mid-change; the
					' Finally clears it even on error.
					_ignoreEvent = True
					_isFilterSet = True
					NewView.Filter = Filter
					NewView.Apply()
				End If
			End If

		Finally
			_ignoreEvent = False
		End Try
	End Sub
	Friend Sub ResetFilter()
		Dim filterRemoved As Boolean
		Dim Views As Outlook.Views = Nothing
		Dim CurrentView, OriginalView As Outlook.View
		Dim Folder As Outlook.Folder = Nothing
		Dim View As ViewFilter.View = Nothing
		Dim applyOK As Boolean
		Try
			Views = Nothing
			OriginalView = Nothing
			CurrentView = Nothing
			Folder = Nothing
			View = Nothing
			applyOK = GetCurrentView(Folder, OriginalView) ' Assign Folder.CurrentView to OriginalView
			If applyOK Then
				' Set as soon as the current view is read, so the Finally clears CategoryNames
				' even when the current view is not the filter view.
				filterRemoved = True
				If OriginalView IsNot Nothing AndAlso OriginalView.Name.ToLower = FILTER_NAME.ToLower Then
					_isMyView = True
				Else
					_isMyView = False
				End If
				If _isMyView Then
					_ignoreEvent = True
					' The empty filter is saved into the view itself, so the filter view is
					' unfiltered when it is shown again later.
					If OriginalView.Filter IsNot Nothing AndAlso OriginalView.Filter.Length > 0 Then
						OriginalView.Filter = ""
						OriginalView.Save()
						_isFilterSet = False
					End If
					'View is now set and filter removed
					Try
						' An error here is swallowed and leaves View as Nothing, in which case the
						' filter view stays current.
						If _Views.Contains(Folder.EntryID) Then
							View = DirectCast(_Views.Item(Folder.EntryID), ViewFilter.View)
						End If
					Catch excObject As Exception
					End Try
					If View IsNot Nothing Then
						Views = DirectCast(OriginalView.Parent, Outlook.Views)
						CurrentView = Views.Item(View.Name)
						If Not CurrentView Is Nothing Then
							CurrentView.Apply()
						End If
					End If
				End If
			End If
		Finally
			_ignoreEvent = False
			If filterRemoved Then
				_CategoryNames.Clear()
			End If
		End Try
	End Sub
	Friend Sub ViewSwitch(ByVal Folder As Outlook.Folder)
		Dim saveNewAllFolders As Boolean
		Dim CurrentView As Outlook.View = Folder.CurrentView
		Dim View As ViewFilter.View = Nothing
		Dim myEntryID As String = Folder.EntryID
		_isFilterSet = False
		_isMyView = False
		If CurrentView IsNot Nothing Then
			' Any other view has its name recorded for this folder. A new entry is added only the
			' first time the folder is seen; otherwise the existing entry's Name is overwritten.
			If CurrentView.Name.ToLower <> FILTER_NAME.ToLower Then
				If _Views.Contains(myEntryID) Then
					View = DirectCast(_Views.Item(myEntryID), ViewFilter.View)
				Else
					View = New ViewFilter.View(myEntryID)
					saveNewAllFolders = True
				End If
				View.Name = CurrentView.Name
				If saveNewAllFolders Then
					_Views.Add(View, myEntryID)
				End If
			Else
				_isMyView = True
				' On the filter view, a nonempty filter marks the filter as set, and Join and
				' Restriction are read back from the filter text unless this class caused the
				' switch.
				If CurrentView.Filter IsNot Nothing AndAlso CurrentView.Filter.Length > 0 Then
					_isFilterSet = True
				End If
				If Not _ignoreEvent Then
					GetFilterSetting(CurrentView.Filter)
				End If
			End If
			If Not _ignoreEvent Then
				Dim Ctrl As QCCtrl = _parent.QcCtrl
				If Not Ctrl Is Nothing Then
					Ctrl.FilterChanged(Me)
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' Gives back the active explorer's current folder and its current view through the ByRef
	''' arguments; any exception is logged and returns False.
	''' </summary>
	Private Function GetCurrentView(ByRef CurrentFolder As Outlook.Folder, ByRef CurrentView As Outlook.View) As Boolean
		Try
			Dim explorer As Outlook.Explorer = PrideTorOutlook.ActiveWindow.MsExplorer
			CurrentFolder = PrideTor.Outlook.GetCurrentFolder(explorer)
			CurrentView = CurrentFolder.CurrentView
			Return True
		Catch objExcp As Exception
			PrideTor.Log.WriteMsg(objExcp)
			Return False
		End Try
	End Function
	Private Sub GetFilterSetting(ByVal Filter As String)
		Dim myCondition As Boolean
		If Filter IsNot Nothing AndAlso Filter.Length > 0 Then
			' Any " OR " in the text selects JoinOR, so a one-term filter reads back as JoinAND.
			myCondition = (Filter.IndexOf(" OR ", StringComparison.OrdinalIgnoreCase) > -1)
			If myCondition Then
				Join = JoinSetting.JoinOR
			Else
				Join = JoinSetting.JoinAND
			End If
			myCondition = (Filter.IndexOf(CONDITION_EQUAL, StringComparison.OrdinalIgnoreCase) > -1)
			If myCondition Then
				Restriction = RestrictSetting.Equal
			Else
				myCondition = (Filter.IndexOf(CONDITION_UNEQUAL, StringComparison.OrdinalIgnoreCase) > -1)
				If myCondition Then
					Restriction = RestrictSetting.Unequal
				Else
					' NotEmpty is tested before Empty because CONDITION_EMPTY is contained in
					' CONDITION_NOT_EMPTY; in the other order a NOT(... IS NULL) filter would read
					' back as Empty.
					myCondition = (Filter.IndexOf(CONDITION_NOT_EMPTY, StringComparison.OrdinalIgnoreCase) > -1)
					If myCondition Then
						Restriction = RestrictSetting.NotEmpty
					Else
						myCondition = (Filter.IndexOf(CONDITION_EMPTY, StringComparison.OrdinalIgnoreCase) > -1)
						If myCondition Then
							Restriction = RestrictSetting.Empty
						Else
							myCondition = (Filter.IndexOf(CONDITION_NOT_LIKE, StringComparison.OrdinalIgnoreCase) > -1)
							If myCondition Then
								Restriction = RestrictSetting.ContainsNot
							Else
								' A filter that matches no known condition falls back to Equal;
								' only Join and Restriction are set here, not CategoryNames.
								Restriction = RestrictSetting.Equal
							End If
						End If
					End If
				End If
			End If
		End If
	End Sub

	Friend Sub New(ByVal parent As ThisApp.Explorer)
		Try
			_parent = parent
		Catch excObject As Exception
			PrideTor.Log.WriteMsg(excObject)
		End Try
	End Sub

End Class
