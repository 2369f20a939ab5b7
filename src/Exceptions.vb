' Defines the add-in's own exception types, each with a fixed user message in German or English. A
' type with no caller-supplied message builds its text in a Shared GetMsg that runs inside the
' MyBase.New call. That function reads Language.LangId and picks German only when it equals 1031,
' the German locale identifier; any other value gets English. The message is fixed when the
' exception is constructed, so a later language change does not alter it. Most constructors also
' forward an optional inner exception to ApplicationException.
Imports CategoryManager.PrideTor
Partial Friend Class ThisApp
   Friend Class Exceptions
      Friend Class AppVersionLockedException
         Inherits ApplicationException
         ''' <summary>
         ''' There is no inner-exception parameter, so the cause of a failed start is not chained to
         ''' this exception.
         ''' </summary>
         Friend Sub New(ByVal value As String)
            MyBase.New(GetMsg(value))
         End Sub
         ''' <summary>
         ''' This must be Shared because it is evaluated as the MyBase.New argument, before the
         ''' instance exists, and instance members cannot be used there.
         ''' </summary>
         Private Shared Function GetMsg(ByVal value As String) As String
            Select Case Language.LangId
               Case Is = 1031
                  Return String.Format("Fehler beim Start der Anwendung {0}. Bitte wenden Sie sich an den Support.", value)
               Case Else
                  Return String.Format("Cannot start the application {0}. Please contact the support.", value)
            End Select
         End Function
      End Class


      Friend Class CategoryExistsException
         Inherits ApplicationException
         Friend Sub New(ByVal CategoryName As String, Optional ByVal inner As Exception = Nothing)
            MyBase.New(GetMsg(CategoryName), inner)
         End Sub
         ''' <summary>
         ''' For CategoryName "Work" and English, this yields "The name 'Work' already exists."
         ''' followed by "Please choose a different name." on a new line, because VbNewLine fills
         ''' {1}.
         ''' </summary>
         Private Shared Function GetMsg(ByVal CategoryName As String) As String
            Select Case Language.LangId
               Case Is = 1031
                  Return String.Format("Der Name '{0}' existiert bereits.{1}Bitte wählen Sie einen anderen Namen.", CategoryName, VBNewLine)
               Case Else
                  Return String.Format("The name '{0}' already exists.{1}Please choose a different name.", CategoryName, VBNewLine)
            End Select
         End Function
      End Class

      Friend Class CategoriesLockedException
         Inherits ApplicationException
         Friend Sub New(Optional ByVal inner As Exception = Nothing)
            MyBase.New(GetMsg(), inner)
         End Sub
         ''' <summary>
         ''' Takes no parameters, so the text never names which list or who holds the lock.
         ''' </summary>
         Private Shared Function GetMsg() As String
            Select Case Language.LangId
               Case Is = 1031
                  Return String.Format("Die Liste der Kategorien ist zur Zeit für Änderungen gesperrt.{0}Bitte versuchen Sie es später nochmal.", VBNewLine)
               Case Else
                  Return String.Format("At present the list of categories is locked and cannot be edited.{0}Please retry again.", VBNewLine)
            End Select
         End Function
      End Class

      Friend Class CategoriesLockMissingException
         Inherits ApplicationException
         Friend Sub New(Optional ByVal inner As Exception = Nothing)
            MyBase.New(GetMsg(), inner)
         End Sub
         Private Shared Function GetMsg() As String
            Select Case Language.LangId
               Case Is = 1031
                  ' String.Format without arguments returns the text unchanged here because the
                  ' text has no braces; adding a literal brace later would make it throw a
                  ' FormatException.
                  Return String.Format("Die Kategorienliste wurde nicht gesperrt.")
               Case Else
                  Return String.Format("The category list is not locked.")
            End Select
         End Function
      End Class

      Friend Class FileFormatNotSupportedException
         Inherits ApplicationException
         Friend Sub New(Optional ByVal inner As Exception = Nothing)
            MyBase.New(GetMsg(), inner)
         End Sub
         Private Shared Function GetMsg() As String
            Select Case Language.LangId
               Case Is = 1031
                  Return "Das Dateiformat wird nicht unterstützt."
               Case Else
                  Return "The file format is not supported."
            End Select
         End Function
      End Class

      Friend Class NoOutlookItemException
         Inherits ApplicationException
         Friend Sub New(Optional ByVal inner As Exception = Nothing)
            MyBase.New(GetMsg(), inner)
         End Sub
         Private Shared Function GetMsg() As String
            Select Case Language.LangId
               Case Is = 1031
                  Return "Das Outlookelement wurde nicht gefunden."
               Case Else
                  Return "The Outlook item couldn´t be found."
            End Select
         End Function
      End Class

      Friend Class NoCategoriesForExportException
         Inherits ApplicationException
         Friend Sub New(Optional ByVal inner As Exception = Nothing)
            MyBase.New(GetMsg(), inner)
         End Sub
         Private Shared Function GetMsg() As String
            Select Case Language.LangId
               Case Is = 1031
                  Return "Bitte fügen Sie der Hauptkategorienliste zuerst Einträge hinzu."
               Case Else
                  Return "Please add entries to the Master Category List first."
            End Select
         End Function
      End Class

      Friend Class ObjectNotFoundException
         Inherits ApplicationException
         ''' <summary>
         ''' Unlike the other types, the caller's message is used as given, with no language choice,
         ''' so the caller is responsible for localizing it.
         ''' </summary>
         Friend Sub New(ByVal msg As String, Optional ByVal inner As Exception = Nothing)
            MyBase.New(msg, inner)
         End Sub
      End Class

   End Class

End Class
