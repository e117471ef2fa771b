'----------------------------------------------------------------------------------------------------
'Stand-in : The product's activation check is not part of this source and cannot be had. This
'           stand-in for it always refuses: no key, setting, date or argument makes it pass.
'----------------------------------------------------------------------------------------------------
Module modLizenz

    Public Function checklicense(ByRef answer As String, ByVal bOption As Boolean) As Boolean
        Return False
    End Function

End Module
