''' <summary>
''' Opens a document (a report, the manual) with the desktop's opener. Process.Start comes first,
''' as on Windows; where Mono refuses a document on Unix, xdg-open is started with the path.
''' </summary>
Public Module DocumentOpener

    Public Sub OpenDocument(ByVal path As String)
        Try
            Process.Start(path)
        Catch ex As System.ComponentModel.Win32Exception When Environment.OSVersion.Platform = PlatformID.Unix
            Process.Start("xdg-open", """" & path.Replace("\"c, IO.Path.DirectorySeparatorChar) & """")
        End Try
    End Sub

End Module
