''' <summary>
''' Swaps the quaviZo.ini beside the test binaries for a test file to check how Bechwin_Eintrag
''' looks up sections and keys, then puts the shipped content back.
''' </summary>
Public Class IniTests

    <Fact>
    Public Sub PortEntryIsFoundAsInWindowsIniFilesElseTheDefault()
        Dim file As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "quaviZo.ini")
        Dim shipped As String = System.IO.File.ReadAllText(file)
        Try
            ' The key appears in two sections. Only the padded, differently cased header matches,
            ' so 4711 shows that headers, keys and values are trimmed and compared without case.
            System.IO.File.WriteAllText(file, "; comment" & vbCrLf & "[Andere]" & vbCrLf & "ServerPort-BIM=1" & vbCrLf &
                                              " [softwareSCHUTZ] " & vbCrLf & "serverport-bim = 4711 " & vbCrLf)
            Assert.Equal("4711", Bechwin_Eintrag("Softwareschutz", "ServerPort-BIM", "1009"))
            Assert.Equal("1009", Bechwin_Eintrag("Fehlt", "ServerPort-BIM", "1009"))
            Assert.Equal("1009", Bechwin_Eintrag("Softwareschutz", "Fehlt", "1009"))
            System.IO.File.Delete(file)
            ' With the file gone, the default comes back.
            Assert.Equal("1009", Bechwin_Eintrag("Softwareschutz", "ServerPort-BIM", "1009"))
        Finally
            System.IO.File.WriteAllText(file, shipped)
        End Try
    End Sub

End Class
