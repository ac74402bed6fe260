Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' A plain ini file ([section] and key=value lines, names matched without case). Every read and
''' write goes to the file at once, so other code writing the same file is never overwritten.
''' </summary>
Public Class CustomIniFile
    Private sFile As String

    ''' <summary>An empty path means the script's main ini, as getMainIniFile names it.</summary>
    Public Sub New(ByVal sPath As String)
        If sPath = "" Then sPath = SomeNativeCalls.mainIniFilePath()
        sFile = sPath
    End Sub

    ''' <summary>Returns Nothing when the key is missing.</summary>
    Private Function readValue(ByVal sKey As String, ByVal sSection As String) As String
        If Not File.Exists(sFile) Then Return Nothing
        Dim sCurrent As String = ""
        For Each sLine As String In File.ReadAllLines(sFile)
            Dim t As String = sLine.Trim()
            If t.StartsWith("[") AndAlso t.EndsWith("]") Then
                sCurrent = t.Substring(1, t.Length - 2)
            ElseIf t.Contains("=") AndAlso String.Equals(sCurrent, sSection, StringComparison.OrdinalIgnoreCase) AndAlso
                   String.Equals(t.Substring(0, t.IndexOf("="c)).Trim(), sKey, StringComparison.OrdinalIgnoreCase) Then
                Return t.Substring(t.IndexOf("="c) + 1).Trim()
            End If
        Next
        Return Nothing
    End Function

    Public Function ReadINI(ByVal sKey As String, ByVal sSection As String, ByVal sDefault As String) As String
        Dim v As String = readValue(sKey, sSection)
        If v Is Nothing Then Return sDefault
        Return v
    End Function

    ''' <summary>Replaces the key's line, or adds it at the end of its section (made when missing).</summary>
    Public Sub WriteINI(ByVal sKey As String, ByVal sSection As String, ByVal sValue As String)
        Dim lines As New List(Of String)
        If File.Exists(sFile) Then lines.AddRange(File.ReadAllLines(sFile))
        Dim sCurrent As String = Nothing
        Dim iLast As Integer = -1
        For i As Integer = 0 To lines.Count - 1
            Dim t As String = lines(i).Trim()
            If t.StartsWith("[") AndAlso t.EndsWith("]") Then
                sCurrent = t.Substring(1, t.Length - 2)
            ElseIf String.Equals(sCurrent, sSection, StringComparison.OrdinalIgnoreCase) AndAlso t.Contains("=") AndAlso
                   String.Equals(t.Substring(0, t.IndexOf("="c)).Trim(), sKey, StringComparison.OrdinalIgnoreCase) Then
                lines(i) = sKey & "=" & sValue
                File.WriteAllLines(sFile, lines)
                Exit Sub
            End If
            If String.Equals(sCurrent, sSection, StringComparison.OrdinalIgnoreCase) AndAlso t <> "" Then iLast = i
        Next
        If iLast < 0 Then
            lines.Add("[" & sSection & "]")
            iLast = lines.Count - 1
        End If
        lines.Insert(iLast + 1, sKey & "=" & sValue)
        File.WriteAllLines(sFile, lines)
    End Sub

    ''' <summary>The stored value; when the key is missing, the default, written first if bWriteDefault.</summary>
    Public Function settingsGetString(ByVal sKey As String, ByVal sSection As String, ByVal sDefault As String, ByVal bWriteDefault As Boolean) As String
        Dim v As String = readValue(sKey, sSection)
        If v Is Nothing Then
            If bWriteDefault Then WriteINI(sKey, sSection, sDefault)
            Return sDefault
        End If
        Return v
    End Function

    ''' <summary>A stored value that does not read as a number gives the default.</summary>
    Public Function settingsGetInt32(ByVal sKey As String, ByVal sSection As String, ByVal iDefault As Integer, ByVal bWriteDefault As Boolean) As Integer
        Dim i As Integer
        If Integer.TryParse(settingsGetString(sKey, sSection, CStr(iDefault), bWriteDefault), i) Then Return i
        Return iDefault
    End Function

    Public Function settingsGetDouble(ByVal sKey As String, ByVal sSection As String, ByVal dDefault As Double, ByVal bWriteDefault As Boolean) As Double
        Dim d As Double
        If Double.TryParse(settingsGetString(sKey, sSection, CStr(dDefault), bWriteDefault), d) Then Return d
        Return dDefault
    End Function

    ''' <summary>Keys are stored by name, e.g. "NumPad4".</summary>
    Public Function settingsGetKey(ByVal sKey As String, ByVal sSection As String, ByVal kDefault As Keys, ByVal bWriteDefault As Boolean) As Keys
        Dim k As Keys
        If [Enum].TryParse(settingsGetString(sKey, sSection, kDefault.ToString(), bWriteDefault), True, k) Then Return k
        Return kDefault
    End Function
End Class
