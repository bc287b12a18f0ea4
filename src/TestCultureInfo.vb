Imports System.Threading
Imports System.Globalization

Public Class TestCultureInfo

    ''' <summary>
    ''' Builds and shows a warning that names the field, the rejected text and, when ObjectTitle is
    ''' non-empty, the object, followed by the current culture's short date pattern. A Nothing or
    ''' empty title drops the " for ..." clause entirely.
    ''' </summary>
    Public Shared Sub WrongDateFormatErrorMsg(ByVal FieldName As String, _
                                              ByVal WrongDateFormat As String, _
                                              ByVal ObjectTitle As String)
        Dim CurrentFormat As String
        Dim TheObjectMsg As String = If((ObjectTitle Is Nothing) OrElse (ObjectTitle.Length = 0), "", _
                                         " for " & ObjectTitle)
        CurrentFormat = GetShortDatePattern()
        ShowMsgBox(FieldName & " date of " & WrongDateFormat & TheObjectMsg & " is an invalid format." & vbNewLine & _
                   "Please correct using the " & CurrentFormat & " format.", _
                   MsgBoxStyle.Exclamation, _
                   "Forecaster", _
                   MessageBoxButtons.OK)
    End Sub

    ''' <summary>
    ''' Reads the current thread culture on every call, so the pattern follows any culture change
    ''' made on that thread.
    ''' </summary>
    Public Shared Function GetShortDatePattern() As String
        Return Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern
    End Function

    ''' <summary>
    ''' Returns an empty string when the current culture formats numbers with "." as the decimal
    ''' separator, "," as the group separator and a single group size of 3. Any other combination
    ''' returns the full multi-paragraph advice text.
    ''' </summary>
    Public Shared Function TestCulture() As String
        ' This function checks the user's regional settings and returns a message (empty message if all OK)
        Dim ErrorMessage As String = ""
        Dim ComputerOSName As String = ExceptionManager.GetOSVersion()
        Dim userCult As System.Globalization.CultureInfo = _
          System.Threading.Thread.CurrentThread.CurrentCulture

        ' get the 3 character language name for Current culture
        Dim currentLang As String = _
          Thread.CurrentThread.CurrentCulture.ThreeLetterISOLanguageName.ToString
        Dim CurrentDecimalSeparator As String = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim CurrentThousandSeparator As String = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator
        Dim CurrentSizeFormat As Integer() = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSizes
        ' OrElse short-circuits, so an empty NumberGroupSizes array stops at the Length test
        ' before index 0 is read. A culture with sizes {3, 2} fails that same Length test.
        If CurrentDecimalSeparator <> "." OrElse CurrentThousandSeparator <> "," OrElse _
           CurrentSizeFormat.Length <> 1 OrElse CurrentSizeFormat(0) <> 3 Then

            ErrorMessage = ErrorMessage + "Your computer's regional setting is not compatible with the number formats used in"
            ' Unless the reported OS name is exactly "Vista", line breaks are inserted inside the
            ' sentences; otherwise each sentence continues on one line through its leading space.
            If ComputerOSName <> "Vista" Then
                ErrorMessage = ErrorMessage + ControlChars.NewLine
            End If
            ErrorMessage = ErrorMessage + " Forecaster3. For example, the program's internal reference numbers such as 123,456,789.00"
            If ComputerOSName <> "Vista" Then
                ErrorMessage = ErrorMessage + ControlChars.NewLine
            End If
            ErrorMessage = ErrorMessage + " are incorrectly interpreted under the current regional settings of your system."
            ErrorMessage = ErrorMessage + ControlChars.NewLine
            ErrorMessage = ErrorMessage + ControlChars.NewLine
            ErrorMessage = ErrorMessage + "To use the Forecaster3 program, you can TEMPORARILY change your computer's Regional Options."
            ErrorMessage = ErrorMessage + ControlChars.NewLine
            ErrorMessage = ErrorMessage + ControlChars.NewLine
            ErrorMessage = ErrorMessage + "Use the ""Regional Options"" in the Control Panel to change the regional setting."
            If ComputerOSName <> "Vista" Then
                ErrorMessage = ErrorMessage + ControlChars.NewLine
            End If
            ErrorMessage = ErrorMessage + " Click the list of formats and select ""English (United States)"" as the current format."
        End If
        Return ErrorMessage

    End Function

End Class
