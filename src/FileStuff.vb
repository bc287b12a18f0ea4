Option Strict Off
Option Explicit On 
Module FileStuff
	
    ' Return the file part of a pathed file name.
    Public Function FileTitle(ByVal file_name As String, Optional ByVal NoExtension As Boolean = False) As String
        ' Comparing a String with Nothing is also true for "", so both empty and null input return
        ' "".
        If file_name = Nothing Then Return ""
        Dim separator As Integer
        ' A backslash or a forward slash counts as a separator.
        separator = file_name.LastIndexOfAny("\/".ToCharArray())
        If separator >= 0 Then
            Dim S As String = file_name.Substring(separator + 1)
            If Not NoExtension Then Return S
            ' Only the last dot is cut, so "a.tar.gz" gives "a.tar", and ".cfg" gives "".
            Dim separator2 As Integer = S.LastIndexOf(".")
            If separator2 >= 0 Then
                Return S.Substring(0, separator2)
            Else
                Return S
            End If
        Else
            ' Without a separator the name comes back whole, extension included even when
            ' NoExtension is True.
            Return file_name
        End If
    End Function

    ' Return the path part of a pathed file name.
    Public Function FilePath(ByVal file_name As String) As String
        If file_name = Nothing Then Return ""
        Dim separator As Integer = file_name.LastIndexOfAny("\/".ToCharArray())
        If separator >= 0 Then
            ' The trailing backslash is kept, so "C:\data\f.txt" gives "C:\data\".
            Return file_name.Substring(0, separator + 1)
        Else
            Return ""
        End If
    End Function
    Public Function FileNameUnquoted(ByVal file_name As String) As String
        Dim Position As Integer = file_name.LastIndexOf("""") 'Get the last occurence of the quote character.
        ' Position < 1 also rejects a lone quote, so at least two characters are needed: """a b"""
        ' gives "a b".
        If Position < 1 OrElse Position <> (file_name.Length - 1) Then Return file_name 'The last occurnece should be the last character. Return string as is if not true.
        Dim Unquoted As String = file_name.Substring(0, Position) 'Chop off the last character.
        If Not file_name.Substring(0, 1) = """" Then Return file_name 'The first character should be the quota character.
        Unquoted = Unquoted.Substring(1, Unquoted.Length - 1) ' Chop off the first character.
        Return Unquoted 'Return the unquoted string
    End Function

End Module 
