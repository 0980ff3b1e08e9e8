' Reads and deletes the settings file whose path DirectoryClass supplies. ReadText loads the
' file's first 28 lines into slots 1 to 28 of a 101-slot array. The registration form uses that
' array to rewrite the file with a new first line. reset_file removes the file, so the next
' registration writes the default entries again. Each method first asks DirectoryClass for the
' folder and returns an empty string when that lookup fails.
Imports System.IO

Namespace Photo
Public Class FileClass

    Public Function ReadText()
        ' Slot 0 is never filled; line n of the file lands in slot n, so callers index the result
        ' from 1.
        Dim ReadLineRecord(100) As String
        Dim i As Integer
        Dim dir As DirectoryClass = New DirectoryClass()
        Dim WDirectory As String = dir.getdirectory()
        ' When the folder lookup failed, an empty string is returned in place of the array, and
        ' getdirectory has already shown its message.
        If WDirectory = vbNullString Then
            Return ""
        End If
        ' Valid only because getdirectory ran just above on this same instance, which sets the
        ' path.
        Dim FileName As String = dir.getfilename()
        Try
            Dim DocumentToOpen As New FileStream(FileName, FileMode.Open, FileAccess.Read)

            Dim DocumentStreamReader As StreamReader

            DocumentStreamReader = New StreamReader(DocumentToOpen)

            i = 1
            ' Runs i from 1 to 28 with one ReadLine per pass, so at most 28 lines are read and any
            ' later lines are ignored.
            Do While (i < 29)
                If i = 1 Then
                    ' Each slot starts as Nothing, and & treats Nothing as an empty string, so a
                    ' ReadLine past end of file stores "" rather than Nothing; a 3-line file
                    ' leaves slots 4 to 28 holding "".
                    ReadLineRecord(1) = ReadLineRecord(1) & DocumentStreamReader.ReadLine()
                ElseIf i = 2 Then
                    ReadLineRecord(2) = ReadLineRecord(2) & DocumentStreamReader.ReadLine()
                ElseIf i = 3 Then
                    ReadLineRecord(3) = ReadLineRecord(3) & DocumentStreamReader.ReadLine()
                ElseIf i = 4 Then
                    ReadLineRecord(4) = ReadLineRecord(4) & DocumentStreamReader.ReadLine()
                ElseIf i = 5 Then
                    ReadLineRecord(5) = ReadLineRecord(5) & DocumentStreamReader.ReadLine()
                ElseIf i = 6 Then
                    ReadLineRecord(6) = ReadLineRecord(6) & DocumentStreamReader.ReadLine()
                ElseIf i = 7 Then
                    ReadLineRecord(7) = ReadLineRecord(7) & DocumentStreamReader.ReadLine()
                ElseIf i = 8 Then
                    ReadLineRecord(8) = ReadLineRecord(8) & DocumentStreamReader.ReadLine()
                ElseIf i = 9 Then
                    ReadLineRecord(9) = ReadLineRecord(9) & DocumentStreamReader.ReadLine()
                ElseIf i = 10 Then
                    ReadLineRecord(10) = ReadLineRecord(10) & DocumentStreamReader.ReadLine()
                ElseIf i = 11 Then
                    ReadLineRecord(11) = ReadLineRecord(11) & DocumentStreamReader.ReadLine()
                ElseIf i = 12 Then
                    ReadLineRecord(12) = ReadLineRecord(12) & DocumentStreamReader.ReadLine()
                ElseIf i = 13 Then
                    ReadLineRecord(13) = ReadLineRecord(13) & DocumentStreamReader.ReadLine()
                ElseIf i = 14 Then
                    ReadLineRecord(14) = ReadLineRecord(14) & DocumentStreamReader.ReadLine()
                ElseIf i = 15 Then
                    ReadLineRecord(15) = ReadLineRecord(15) & DocumentStreamReader.ReadLine()
                ElseIf i = 16 Then
                    ReadLineRecord(16) = ReadLineRecord(16) & DocumentStreamReader.ReadLine()
                ElseIf i = 17 Then
                    ReadLineRecord(17) = ReadLineRecord(17) & DocumentStreamReader.ReadLine()
                ElseIf i = 18 Then
                    ReadLineRecord(18) = ReadLineRecord(18) & DocumentStreamReader.ReadLine()
                ElseIf i = 19 Then
                    ReadLineRecord(19) = ReadLineRecord(19) & DocumentStreamReader.ReadLine()
                ElseIf i = 20 Then
                    ReadLineRecord(20) = ReadLineRecord(20) & DocumentStreamReader.ReadLine()
                ElseIf i = 21 Then
                    ReadLineRecord(21) = ReadLineRecord(21) & DocumentStreamReader.ReadLine()
                ElseIf i = 22 Then
                    ReadLineRecord(22) = ReadLineRecord(22) & DocumentStreamReader.ReadLine()
                ElseIf i = 23 Then
                    ReadLineRecord(23) = ReadLineRecord(23) & DocumentStreamReader.ReadLine()
                ElseIf i = 24 Then
                    ReadLineRecord(24) = ReadLineRecord(24) & DocumentStreamReader.ReadLine()
                ElseIf i = 25 Then
                    ReadLineRecord(25) = ReadLineRecord(25) & DocumentStreamReader.ReadLine()
                ElseIf i = 26 Then
                    ReadLineRecord(26) = ReadLineRecord(26) & DocumentStreamReader.ReadLine()
                ElseIf i = 27 Then
                    ReadLineRecord(27) = ReadLineRecord(27) & DocumentStreamReader.ReadLine()
                ElseIf i = 28 Then
                    ReadLineRecord(28) = ReadLineRecord(28) & DocumentStreamReader.ReadLine()

                End If
                i = i + 1

            Loop


            ' Closing the reader also closes the FileStream beneath it.
            DocumentStreamReader.Close()
        Catch ex As Exception
        End Try
        ' Any failure is swallowed, such as a missing file; slots never reached keep Nothing, so a
        ' file that cannot be opened yields an array whose slots are all Nothing.
        Return ReadLineRecord
    End Function

    ''' <summary>
    ''' Deletes the settings file if present and returns its path, or returns an empty string when
    ''' the folder lookup failed; delete errors are ignored and the path is still returned.
    ''' </summary>
    Public Function reset_file() As String
        Dim dir As DirectoryClass = New DirectoryClass()
        Dim WDirectory As String = dir.getdirectory()
        If WDirectory = vbNullString Then
            Return ""
        End If
        Dim FileName As String = dir.getfilename()
        Try
            If System.IO.File.Exists(FileName) Then
                System.IO.File.Delete(FileName)
            End If
        Catch ex As Exception

        End Try
        Return FileName
    End Function

End Class
End Namespace
