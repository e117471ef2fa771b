Module modINI

    '----------------------------------------------------------------------------------------------------
    'Purpose : Reads an entry from quaviZo.ini beside the program, with section and key found as in
    '          Windows INI files. Gives the default when the file, the section or the key is missing.
    '----------------------------------------------------------------------------------------------------
    Public Function Bechwin_Eintrag(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        Dim file As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "quaviZo.ini")
        Dim inSection As Boolean = False

        If Not System.IO.File.Exists(file) Then Return defaultValue
        For Each line As String In System.IO.File.ReadAllLines(file)
            line = line.Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                inSection = String.Equals(line.Substring(1, line.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase)
            ElseIf inSection AndAlso line.Contains("=") Then
                Dim equals As Integer = line.IndexOf("=")
                If String.Equals(line.Substring(0, equals).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                    Return line.Substring(equals + 1).Trim()
                End If
            End If
        Next
        Return defaultValue
    End Function

End Module
