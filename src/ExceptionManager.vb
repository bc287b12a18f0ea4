' Builds a plain-text crash report for an exception and gives it to the user in two ways: it is
' appended to a log file and placed in the body of a prepared mail message. Publish assembles the
' whole report in one StringBuilder. It starts with an environment header from CurrentOSData,
' which calls GetOSVersion, then adds the version, the time and the command line if one is set.
' After that comes one numbered section per exception in the InnerException chain, each listing
' the exception's public properties by reflection, followed by its stack trace. The finished text
' goes first to WriteToLog, then a message box tells the user where it was saved, and then
' SendEmailMessage opens a mailto link. Each helper catches its own failure and shows it in a
' message box rather than throwing.
Option Explicit On 

Imports System
Imports System.Text
Imports System.Reflection
Imports System.Diagnostics
Imports System.Collections.Specialized

Public Class ExceptionManager

    ''' <summary>
    ''' A null exception still produces the environment header plus a short notice, and that text is
    ''' still logged and mailed. Sections are numbered from 1 by counter, so an exception wrapping
    ''' one inner exception yields sections "1)" and "2)".
    ''' </summary>
    Public Shared Sub Publish(ByVal exception As Exception)
        ' Creating Exception Information
        ' Let's prepare the information that comes with exceptions
        Dim seperatorLine As String = "*********************************************"
        Dim exceptionMessage As StringBuilder = New StringBuilder
        Dim counter As Int32 = 1
        exceptionMessage.AppendFormat("{0}{0}Environment Information{0}{1}", _
               Environment.NewLine, _
               seperatorLine)
        exceptionMessage.AppendFormat("{0}{1}", _
                       Environment.NewLine, _
                        CurrentOSData)
        exceptionMessage.AppendFormat("{0}{1}", _
                        Environment.NewLine, _
                        "Forecaster3 - Version " & _
                        Globals.FullVersionCaption & _
                        ", " & _
                        Now().ToShortDateString & _
                        " " & _
                        Now().ToLongTimeString)

        ' The command line is reported only when CommandString is non-empty.
        If Globals.CommandString.Length > 0 Then
            exceptionMessage.AppendFormat("{0}{1}", _
               Environment.NewLine, _
                "Command Line = " + Globals.CommandString)
        End If

        If exception Is Nothing Then
            exceptionMessage.AppendFormat("{0}{0}No Exception object has been provided..{0}", _
                             Environment.NewLine)
        Else
            Dim propertyInfo As PropertyInfo
            Dim exc As Exception

            Dim info As PropertyInfo()
            Dim co As Collections.Specialized.NameValueCollection
            Dim max As Int32
            Dim i As Int32

            exc = exception
            ' The test sits at the bottom of the loop, so the outermost exception always gets a
            ' section. Each pass then moves to InnerException, and the walk ends after the
            ' innermost exception, whose InnerException is Nothing.
            Do
                ' Additional Information: Name and value of each property,
                ' including inherited properties from parent classes of the exception
                exceptionMessage.AppendFormat("{0}{0}{1}) Exception Information{0}{2}", _
                               Environment.NewLine, _
                               counter.ToString, _
                               seperatorLine)
                exceptionMessage.AppendFormat("{0}Exception Type: {1}", _
                                Environment.NewLine, _
                                exc.GetType.FullName)

                'Use the GetType method to get the properties of the exception
                info = exc.GetType.GetProperties()
                ' Every public property returned for the runtime type is read by reflection,
                ' including inherited ones. InnerException and StackTrace are skipped here because
                ' the loop itself and the block below report them.
                For Each propertyInfo In info

                    ' Ignore two properties: InnerException and StackTrace
                    ' They are handled in the following Steps
                    If propertyInfo.Name <> "InnerException" And _
                            propertyInfo.Name <> "StackTrace" Then
                        ' A property whose value is Nothing is printed as "Name: NULL" rather than
                        ' as an empty value.
                        If propertyInfo.GetValue(exc, Nothing) Is Nothing Then

                            exceptionMessage.AppendFormat("{0}{1}: NULL", _
                                                            Environment.NewLine, _
                                                            propertyInfo.Name)
                        Else
                            ' VB's And evaluates both conditions. Only a property named
                            ' AdditionalInformation on an exception derived from
                            ' ApplicationException gets this branch. Its value is cast to
                            ' NameValueCollection and printed as one "key: value" line per entry.
                            ' An empty collection prints nothing at all for that property.
                            If propertyInfo.Name = "AdditionalInformation" And _
                                TypeOf (exc) Is ApplicationException Then
                                If propertyInfo.GetValue(exc, Nothing) IsNot Nothing Then
                                    co = CType(propertyInfo.GetValue(exc, Nothing), NameValueCollection)
                                    If co.Count > 0 Then
                                        exceptionMessage.AppendFormat("{0}AdditionalInformation:", _
                                                                       Environment.NewLine)
                                        ' With three entries, max is 2 and the loop prints indexes
                                        ' 0, 1 and 2.
                                        max = co.Count - 1
                                        For i = 0 To max
                                            exceptionMessage.AppendFormat("{0}{1}: {2}", _
                                                                        Environment.NewLine, _
                                                                        co.GetKey(i), _
                                                                        co(i))
                                        Next i
                                    End If
                                End If
                            Else

                                ' Any other non-null value is written through AppendFormat's
                                ' default string conversion of the object.
                                exceptionMessage.AppendFormat("{0}{1}: {2}", _
                                                              Environment.NewLine, _
                                                              propertyInfo.Name, _
                                                              propertyInfo.GetValue(exc, Nothing))
                            End If
                        End If
                    End If
                Next

                ' StackTrace is Nothing for an exception object that was never thrown, and then
                ' its whole section is omitted.
                If exc.StackTrace IsNot Nothing Then
                    ' Get the StackTrace
                    exceptionMessage.AppendFormat("{0}{0}StackTrace Information{0}{1}", _
                                                  Environment.NewLine, _
                                                  seperatorLine)
                    exceptionMessage.AppendFormat("{0}{1}", _
                                                   Environment.NewLine, _
                                                   exc.StackTrace)
                End If

                'next exception
                exc = exc.InnerException
                counter += 1
            Loop Until exc Is Nothing


        End If

        ' Eight blank lines separate this report from the next one appended to the same log file.
        exceptionMessage.Append(Environment.NewLine)
        exceptionMessage.Append(Environment.NewLine)
        exceptionMessage.Append(Environment.NewLine)
        exceptionMessage.Append(Environment.NewLine)
        exceptionMessage.Append(Environment.NewLine)
        exceptionMessage.Append(Environment.NewLine)
        exceptionMessage.Append(Environment.NewLine)
        exceptionMessage.Append(Environment.NewLine)

        Dim ex As String = exceptionMessage.ToString
        Dim msg As String = ""
        ' The log is written before the message box that names the log file and before mail is
        ' attempted, so the report is on disk even if the mail client never opens.
        WriteToLog(ex, Globals.ExceptionEventFileName)
        msg += "Information about a Forecaster3 program exception has been saved in the file named: " + ControlChars.NewLine
        msg += Globals.ExceptionEventFileName + ControlChars.NewLine & ControlChars.NewLine
        msg += "An email message will be prepared for you to send on to us." + ControlChars.NewLine
        msg += "Please send this important message to help us fix this problem."
        MyMsgBox(msg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)

        SendEmailMessage(ex)

    End Sub 'Publish

    ''' <summary>
    ''' FileMode.Append creates the file if it is missing and positions writes at its end, so
    ''' reports accumulate across runs. Each entry is preceded by two line breaks and the current
    ''' date and time. Any failure to open or write is caught and shown with the tag "1.
    ''' WriteToLog.", which lets Publish continue to the mail step.
    ''' </summary>
    Private Shared Sub WriteToLog(ByVal entry As String, ByVal FileName As String)
        Try
            Using fs As IO.FileStream = IO.File.Open(FileName, IO.FileMode.Append, IO.FileAccess.Write)
                Using st As New IO.StreamWriter(fs)
                    st.Write(ControlChars.NewLine + ControlChars.NewLine & DateString + "  " & TimeString)
                    st.Write(entry)
                    st.Close()
                End Using
                fs.Close()
            End Using
        Catch ex As Exception
            MyMsgBox(ex.Message & ControlChars.NewLine & ControlChars.NewLine & "1. WriteToLog.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub 'WriteToLog

    ''' <summary>
    ''' Builds a mailto URI with a fixed subject and the encoded report as its body, prefixed by a
    ''' request line. It passes the URI to Process.Start so the shell opens the default mail client.
    ''' If that throws, for example because no handler is registered for mailto, the catch block
    ''' instead shows the address and the log file name so the user can send the file by hand.
    ''' </summary>
    Private Shared Sub SendEmailMessage(ByVal MsgBody As String)
        Dim msg As String = ""
        Try
            Dim strMessage As String
            Dim sb As New System.Text.StringBuilder
            strMessage = "********Please send this important information. Thanks.***********"
            ' mailto bodies cannot hold raw line breaks or a bare %, &, # or +, so these are
            ' percent-encoded, % first, and each CR LF pair as %0d%0a to keep the report's line
            ' layout in the mail client.
            MsgBody = MsgBody.Replace("%", "%25").Replace("&", "%26").Replace("#", "%23").Replace("+", "%2B")
            MsgBody = MsgBody.Replace(ControlChars.NewLine, "%0d%0a")
            sb.Append("mailto:feedback@planner-help.example")
            sb.Append("?subject=Exception Event")
            sb.Append("&body=" & strMessage & MsgBody)
            System.Diagnostics.Process.Start(sb.ToString)
        Catch ex As Exception
            msg += "***Please send this important information. Thanks.***" + ControlChars.NewLine & ControlChars.NewLine
            msg += "Please send an e-mail message to:" + ControlChars.NewLine
            msg += "feedback@planner-help.example" + ControlChars.NewLine & ControlChars.NewLine
            msg += "Please attach this important file: " + ControlChars.NewLine
            msg += Globals.ExceptionEventFileName + ControlChars.NewLine & ControlChars.NewLine
            msg += "Thank you."
            MyMsgBox(msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)

        End Try
    End Sub 'SendEmailMessage

    ''' <summary>
    ''' Joins four parts with ", ": the OSVersion string, the platform enum name, the label from
    ''' GetOSVersion and the dotted version number. For example, Major 5, Minor 1, Build 2600 and
    ''' Revision 0 end the string with "WinXP, 5.1.2600.0".
    ''' </summary>
    Public Shared Function CurrentOSData() As String
        Dim data As String = ""
        'Concatenate operating system name, platform, version, and service pack information
        data += Environment.OSVersion.ToString()
        data += ", "

        'add operating system enumerated value
        data += Environment.OSVersion.Platform.ToString()
        data += ", "
        data += GetOSVersion()
        data += ", "

        'concatenate friendly version
        data += Environment.OSVersion.Version.Major.ToString()
        data += "."
        data += Environment.OSVersion.Version.Minor.ToString()
        data += "."
        data += Environment.OSVersion.Version.Build.ToString()
        data += "."
        data += Environment.OSVersion.Version.Revision.ToString()

        Return data
    End Function

    ''' <summary>
    ''' Maps the platform and then the major and minor version numbers to a short label. Any
    ''' combination not matched falls out of the Select blocks to the final "Unknown". That includes
    ''' NT major 5 with a minor above 2 and platforms other than the four listed.
    ''' </summary>
    Public Shared Function GetOSVersion() As String
        Select Case CInt(System.Environment.OSVersion.Platform)
            Case PlatformID.Win32S
                Return "Win 3.1"
            Case PlatformID.Win32Windows
                ' OK, so there are three Windows 9X-based products
                Select Case CInt(Environment.OSVersion.Version.Minor)
                    Case 0
                        Return "Win95"
                    Case 10
                        Return "Win98"
                    Case 90
                        Return "WinME"
                    Case Else
                        Return "Unknown"
                End Select
            Case PlatformID.Win32NT
                Select Case CInt(Environment.OSVersion.Version.Major)
                    Case 3
                        Return "NT 3.51"
                    Case 4
                        Return "NT 4.0"
                    Case 5
                        ' 5.X are WinXP, Win2000/2003
                        Select Case CInt(Environment.OSVersion.Version.Minor)
                            Case 0
                                Return "Win2000"
                            Case 1
                                Return "WinXP"
                            Case 2
                                Return "Win2003"
                        End Select
                    ' Every NT major version of 6 or higher is reported as "Vista", so newer
                    ' systems get that label too.
                    Case Is >= 6
                        'Note Major = 6 is  "Vista"
                        Return "Vista"
                    Case Else
                        Return "Unknown"
                End Select
            Case PlatformID.WinCE
                Return "Win CE"
        End Select
        Return "Unknown"
    End Function
End Class 'ExceptionManager
