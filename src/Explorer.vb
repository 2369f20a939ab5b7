Imports Office = Microsoft.Office.Core
Imports OutlookEx = Microsoft.Office.Interop.Outlook

Partial Friend Class ThisApp
   Partial Friend Class Explorer
      Implements ThisApp.IQCWindow
      Implements PrideTor.IOutlookWindow

      Private _VbExplorer As PrideTorOutlook.Explorer
      Private _QCCtrl As QCCtrl
      Private _IgnoreViewSwitch As Boolean
      Private _ItemRemoved As Boolean

   End Class

   ''' <summary>
   ''' The windows (explorer and inspector) that carry a category task pane.
   ''' </summary>
   Friend Interface IQCWindow
      ReadOnly Property TaskPane() As Office.CustomTaskPane
      ReadOnly Property QcCtrl() As QCCtrl
   End Interface

End Class
