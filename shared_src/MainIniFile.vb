Partial Public Class SomeNativeCalls

    ''' <summary>The path of the script's main ini, as getMainIniFile names it.</summary>
    Friend Shared Function mainIniFilePath() As String
        getMainIniFile()
        Return sMainIniFile
    End Function

End Class
