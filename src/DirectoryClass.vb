' Builds the path of the program's settings folder under the user's application-data folder,
' creating the folder if needed, and the path of the ini file inside it.
Namespace Photo
Public Class DirectoryClass

    Private wdirname As String
    Private filename As String
    Dim WDirectory As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
    Public Function getdirectory()

        wdirname = WDirectory & "\solsarix"
        filename = wdirname & "\photo_dt.ini"
        If System.IO.Directory.Exists(WDirectory) Then
            If System.IO.Directory.Exists(wdirname) Then
            Else
                MkDir(wdirname)
            End If
        Else
            MsgBox("Your system is not Microsoft Windows")
            wdirname = vbNullString

        End If
        Return wdirname
    End Function

    ''' <summary>
    ''' Returns Nothing unless getdirectory has already run on this same instance, since only that
    ''' method sets the field.
    ''' </summary>
    Public Function getfilename()
        Return filename
    End Function
End Class
End Namespace
