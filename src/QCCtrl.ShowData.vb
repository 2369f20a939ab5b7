' Refreshes the control's category view from its owner window, initializing on the first call and
' then redrawing only what the change flags mark as changed, followed by the filter and its
' tooltip.
Imports C1.Win.C1FlexGrid
Imports CategoryManager.QcGlobal
Imports CategoryManager.PrideTorLicense.License
Imports System.Resources


Partial Public Class QCCtrl
    Inherits System.Windows.Forms.UserControl
    Implements PrideTor.IControlResource


#Region "Variables and Properties"


#End Region

#Region "Form"

    Friend Sub ShowData(ByVal owner As PrideTor.IOutlookWindow, Optional ByVal ChangedMasterlist As Boolean = False, _
                        Optional ByVal ChangedGroups As Boolean = False, Optional ByVal ChangedSelectedCategories As Boolean = False, _
                        Optional ByVal ChangedSelectedItems As Boolean = False)

        Try
            ' On the first call all four change flags are forced true so everything loads, with
            ' _IgnoreEvent suppressing handlers during Init.
            If Not _IsInit Then
                fg1 = fg
                _IgnoreEvent = True
                Init(owner)
                ChangedMasterlist = True
                ChangedGroups = True
                ChangedSelectedCategories = True
                ChangedSelectedItems = True
                _IgnoreEvent = False

                SetSearchBoxData(False)
            End If

            If ChangedSelectedCategories OrElse ChangedSelectedItems Then
                GetCurrentCategories(MyParent, _SelectedCategories, _SelectedItems)
            End If

            ' Returns before any redraw when the data writer says to ignore updates, though the
            ' current categories were already read.
            If _DataWriter.IgnoreUpdate Then Exit Sub

            ' Setting Text with _IgnoreEvent on keeps the combo resync from triggering a handler.
            If _LastGroupSelected <> cboGroups.Text Then
                _IgnoreEvent = True
                cboGroups.Text = LastGroupSelected
                _IgnoreEvent = False
            End If

            If ChangedGroups Then
                _UpdateGroups = True
                DisplayGroups()
                _UpdateGroups = False
            Else
                ' Without a group change, any other flag redraws only the selected group's
                ' categories.
                Select Case True
                    Case ChangedMasterlist, ChangedSelectedCategories, ChangedSelectedItems
                        DisplayCategories(GetGroup(cboGroups.SelectedIndex), True)
                End Select
            End If

            FilterChanged(Nothing)

            tbFilterApply.ToolTipText = GetCurrentFilterDescription()

        Finally
            ' Cleared here as well so an exception in DisplayGroups cannot leave _UpdateGroups
            ' set.
            _UpdateGroups = False

        End Try

    End Sub

#End Region


End Class
