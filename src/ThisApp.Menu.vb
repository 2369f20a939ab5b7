' Implements the ribbon callbacks as Shared members that branch on Control.Id. GetResource maps a
' numeric tag plus the language offset to a German or English label. ButtonClick dispatches
' clicks, and the Delete case is routed through the active explorer to the add-in's Explorer
' object. Several built-in navigation commands are let through after a reminder flag is set. The
' Get* callbacks supply enabled state, images, labels, visibility and toggle state, and any id not
' listed falls back to False, Nothing or an empty string.
Imports Office = Microsoft.Office.Core
Imports C1.Win.C1FlexGrid
Imports OutlookEx = Microsoft.Office.Interop.Outlook

Partial Friend Class ThisApp
   Partial Friend Class Menu
      ''' <summary>
      ''' Returns "" when Tag is zero or when Tag plus the offset hits no case, so an unknown tag
      ''' shows as an empty label instead of raising an error.
      ''' </summary>
      Friend Shared Function GetResource(ByVal Tag As Integer) As String
         Dim TmpTag As Integer = 0
         Dim Label As String = ""

         ' An Integer used as a condition is True for any nonzero value, so only Tag 0 skips the
         ' lookup.
         If Tag Then
            ' The German texts sit at 2000–2020 and the English ones at 12000–12020. For example,
            ' if the sum is 12002 the label is "Manage Categories", and if it is 2002 the label is
            ' "Kategorien verwalten".
            TmpTag = Tag + PrideTor.Language.Offset
            Select Case TmpTag
               Case Is = 2000
                  Label = "Kategorien"

               Case Is = 2001
                  Label = "Kategorien"

               Case Is = 2002
                  Label = "Kategorien verwalten"

               Case Is = 2003
                  Label = "Kategorien verwalten"

               Case Is = 2004
                  Label = "Seitenbar"

               Case Is = 2005
                  Label = "Kategorieauswahldialog anzeigen"

               Case Is = 2006
                  Label = "Einstellungen"

               Case Is = 2007
                  Label = "Kategoriegruppen"

               Case Is = 2008
                  Label = "Kategoriegruppen verwalten"

               ' No case exists for 2009 to 2011 or 12009 to 12011, so those tags come back as "".
               Case Is = 2012
                  Label = "Extras"

               Case Is = 2013
                  Label = "Info"

               Case Is = 2014
                  Label = "Hilfe"

               Case Is = 2015
                  Label = "Support"

               Case Is = 2016
                  Label = "Eine E-Mail an den Produktsupport senden."

               Case Is = 2017
                  Label = "Lizenzverwaltung"

               Case Is = 2018
                  Label = "Eine Produktlizenz einfach installieren oder bestellen."

               Case Is = 2019
                  Label = "Hier werden die Programmfunktionen erklärt."

               Case Is = 2020
                  Label = "Wichtige Hinweise"

               Case Is = 12000
                  Label = "Categories"

               Case Is = 12001
                  Label = "Categories"

               Case Is = 12002
                  Label = "Manage Categories"

               Case Is = 12003
                  Label = "Manage Categories"

               Case Is = 12004
                  Label = "Sidebar"

               Case Is = 12005
                  Label = "Display Category Chooser"

               Case Is = 12006
                  Label = "Settings"

               Case Is = 12007
                  Label = "Category Groups"

               Case Is = 12008
                  Label = "Manage Category Groups"

               Case Is = 12012
                  Label = "Tools"

               Case Is = 12013
                  Label = "About"

               Case Is = 12014
                  Label = "Help"

               Case Is = 12015
                  Label = "Support"

               Case Is = 12016
                  Label = "Contact the product support by e-mail."

               Case Is = 12017
                  Label = "License Management"

               Case Is = 12018
                  Label = "Easily install or order a product license."

               Case Is = 12019
                  Label = "The program features are explained here."

               Case Is = 12020
                  Label = "Important notes"

            End Select

         End If
         Return Label
      End Function

      ''' <summary>
      ''' Cancel is ByRef, and the cases here only ever set it to False, which leaves the built-in
      ''' command free to run. Ids without a case leave Cancel as the caller passed it.
      ''' </summary>
      Friend Shared Sub ButtonClick(ByVal Control As Office.IRibbonControl, Optional ByRef Cancel As Boolean = False)
         Select Case Control.Id
            Case "Delete"
               ' Passes the ribbon context, which DeleteButtonClicked checks before doing
               ' anything.
               DeleteButtonClicked(Control.Context)
               Cancel = False

            ' These two ids only let the built-in command run.
            Case "MessagePrevious", "MessageNext"
               Cancel = False

            ' The flag is set before the built-in navigation changes the selection, so the
            ' reminder code that reads it can tell this selection change came from one of these
            ' commands.
            Case "ViewFirstItemInFolder", "ViewLastItemInFolder"
               CategoryReminder.ignoreCatReminderFromSelectionChange = True
               Cancel = False

            Case "ViewPreviousUnreadItem", "ViewPreviousItemInConversation", "ViewPreviousItemFromSender", "ViewPreviousHighImportanceItem", "ViewPreviousFlaggedMessage"
               CategoryReminder.ignoreCatReminderFromSelectionChange = True
               Cancel = False

            Case "ViewNextUnreadItem", "ViewNextItemInConversation", "ViewNextItemFromSender", "ViewNextHighImportanceItem", "ViewNextFlaggedMessage"
               CategoryReminder.ignoreCatReminderFromSelectionChange = True
               Cancel = False

            ' The four dialog commands are guarded by AppError(True), so none of them opens while
            ' it returns True. About, License, Support and Help have no such guard.
            Case "ShowTools"
               If Not ThisApp.AppError(True) Then
                  Application.DisplayManageCategories()
               End If

            Case "CategoryGroups"
               If Not ThisApp.AppError(True) Then
                  Application.DisplayCategoryGroups(Nothing)
               End If

            Case "QuickCats"
               If Not ThisApp.AppError(True) Then
                  QcGlobal.DisplayActiveQc()
               End If

            Case "Settings"
               If Not ThisApp.AppError(True) Then
                  Application.DisplaySettings(Nothing)
               End If

            Case "About"
               Dim AboutForm As PrideTorAboutForm = New PrideTorAboutForm()
               AboutForm.Display()

            Case "License"
               Dim License As PrideTorLicenseForm = New PrideTorLicenseForm()
               ' DisplayLicenseManager may return Nothing, and the support mail is shown only when
               ' it does not.
               Dim Manager As PrideTor.Support.SupportMail = License.DisplayLicenseManager()
               If Manager IsNot Nothing Then
                  Manager.Display()
               End If

            Case "Support"
               Dim Support As PrideTor.Support = New PrideTor.Support()
               Dim Mail As PrideTor.Support.SupportMail = Nothing
               Dim UserData As String = Nothing
               ' Server configuration is attached only when the feature status is -1 or greater.
               ' Otherwise UserData stays Nothing and the request is built without it.
               If PrideTorLicense.License.FeatureStatus(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False, Nothing) > -1 Then
                  Try
                     Dim Config As SyncConfig = ThisApp.Settings.SyncData.ServerData.ConfigUser
                     UserData = Config.ToString
                  Catch ex As Exception
                     PrideTor.Log.WriteMsg(ex)
                  End Try
               End If
               Mail = Support.CreateSupportRequest(PrideTorLicense.License.GetLicenseInfo(), PrideTorLicense.License.GetCustomerInfo(), "", UserData)
               If Mail IsNot Nothing Then
                  Mail.Display()
               End If

            Case "Help"
               Application.DisplayHelp()
         End Select
      End Sub

      ''' <summary>
      ''' Does nothing unless the context is an Outlook explorer, which means a Delete raised from
      ''' another window type is ignored here.
      ''' </summary>
      Private Shared Sub DeleteButtonClicked(ByVal sender As Object)
         If TypeOf sender Is OutlookEx.Explorer Then
            ' The explorer comes from the active window, not from the sender. DirectCast throws
            ' InvalidCastException if AppExplorer is not this add-in's Explorer.
            Dim Explorer As PrideTorOutlook.Explorer = PrideTorOutlook.ActiveWindow.VbExplorer
            Dim AppExplorer As ThisApp.Explorer = DirectCast(Explorer.AppExplorer, ThisApp.Explorer)
            AppExplorer.DeleteButtonClicked()
         End If
      End Sub

      ''' <summary>
      ''' Only "Settings" is enabled; every other control id is reported as disabled.
      ''' </summary>
      Friend Shared Function GetEnabled(ByVal Control As Office.IRibbonControl) As Boolean
         Select Case Control.Id
            Case "Settings"
               Return True

            Case Else
               Return False
         End Select
      End Function

      ''' <summary>
      ''' Returning Nothing for other ids leaves those controls without a custom image from this
      ''' callback.
      ''' </summary>
      Friend Shared Function GetImage(ByVal Control As Office.IRibbonControl) As Drawing.Bitmap
         Select Case Control.Id
            Case "CategoryGroups"
               Return My.Resources.group
            Case "QuickCats"
               Return My.Resources.sidebar
            Case Else
               Return Nothing
         End Select
      End Function

      Friend Shared Function GetLabel(ByVal Control As Office.IRibbonControl) As String
         Select Case Control.Id
            ' The label carries the version checker's message only while Issues is True, and is ""
            ' otherwise.
            Case Is = "News1"
               If PrideTorOutlook.SupportedVersionChecker.Issues Then
                  Return PrideTorOutlook.SupportedVersionChecker.Message
               Else
                  Return ""
               End If
            Case Else
               Return String.Empty
         End Select
      End Function

      Friend Shared Function GetTogglePressed(ByVal Control As Office.IRibbonControl) As Boolean
         Select Case Control.Id

            ' Only a control whose id is the empty string reports as pressed, so every real toggle
            ' id reads as not pressed.
            Case ""
               Return True

            Case Else
               Return False
         End Select
      End Function

      Friend Shared Function GetVisible(ByVal Control As Office.IRibbonControl) As Boolean
         Select Case Control.Id
            Case "Settings"
               Return True

            ' This checks the id "News", while GetLabel checks "News1", so visibility and label
            ' text are supplied for different controls.
            Case "News"
               Return PrideTorOutlook.SupportedVersionChecker.Issues

            Case Else
               Return False
         End Select
      End Function

      ''' <summary>
      ''' Both branches are empty, so text changes in any ribbon textbox are accepted and ignored.
      ''' </summary>
      Friend Shared Sub TextboxChange(ByVal Control As Office.IRibbonControl, ByVal Text As String)
         Select Case Control.Id
            Case ""
            Case Else
         End Select
      End Sub

      ''' <summary>
      ''' pressed is ByRef and is overwritten on every call: True only for the empty id, False for
      ''' every other id, whatever the ribbon passed in.
      ''' </summary>
      Friend Shared Sub ToggleButtonClick(ByVal Control As Office.IRibbonControl, ByRef pressed As Boolean)
         Select Case Control.Id
            Case ""
               pressed = True
            Case Else
               pressed = False
         End Select
      End Sub
   End Class

End Class
