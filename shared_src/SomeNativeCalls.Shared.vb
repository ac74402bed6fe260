' Small helpers shared by the scripts: drawing the debug lines in debugList, MD5-hashing a file
' and the script's own DLL, deleting map blips of one icon, and testing whether two numbers are
' close. getMyHash hashes the DLL through getFileHash, then saves the result under
' scripts\Mods.HashList.
Imports System.IO
Imports System.Drawing
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports GTA

' Helpers that both parts' SomeNativeCalls use, compiled into both from this one file.
Partial Public Class SomeNativeCalls

    Private Sub debugMsgTick()
        If debugList.Count = 0 Then Return
        Dim lineWidth As Double
        Dim lineY As Double = 100.0
        lineWidth = 10.0
        Dim line As String
        For Each line In debugList
            ' The background width grows by 12 per character and is capped at 365, so a
            ' 20-character line gets 240 and a 40-character line gets 365. The box is centred at
            ' 10 + width/2, which puts its left edge at x = 10, level with the text.
            lineWidth = Math.Min(line.Length * 12, 365)
            drawRectX(10.0 + lineWidth / 2.0, lineY + 10.0, lineWidth, 23.0, Color.FromArgb(150, 0, 0, 0))
            drawText(line, 10.0, CShort(lineY), Color.White, Nothing)
            lineY += 16.0
        Next
    End Sub

  Public Shared Function getFileHash(ByVal sFile As String) As String
    Dim fs As New FileStream(sFile, FileMode.Open, FileAccess.Read, FileShare.Read, 8192)
    Dim oProvider As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()
    oProvider.ComputeHash(fs)
    fs.Close()
    fs.Dispose()
    Dim oBytes() As Byte = oProvider.Hash
    Dim sBuilder As StringBuilder = New StringBuilder()
    Dim currByte As Byte
    For Each currByte In oBytes
      ' Each byte is written in hex without a leading zero, so a byte of 0x0A gives "A" and the
      ' result can be shorter than 32 characters.
      sBuilder.Append(String.Format("{0:X1}", currByte))
    Next
    Return sBuilder.ToString()
  End Function

  Public Shared Function getMyHash() As String
    Dim tmpDLL As String = Assembly.GetExecutingAssembly.GetName.Name + ".dll"
    Dim myPath As String = Directory.GetCurrentDirectory
    Dim sFile As String = myPath + "\scripts\" + Path.GetFileName(tmpDLL)
    ' The hashing sits outside the Try, so a missing DLL throws to the caller. Only a failure to
    ' write the hash file falls back to the fixed string below.
    Dim myHash As String = getFileHash(sFile)
    Try
      If Not Directory.Exists(".\scripts\Mods.HashList\") Then Directory.CreateDirectory(".\scripts\Mods.HashList\")
      Dim logW As StreamWriter = New StreamWriter(".\scripts\Mods.HashList\" + tmpDLL + "_hash.txt")
      logW.Write(Path.GetFileName(Assembly.GetExecutingAssembly.GetName.Name) + ": " + myHash)
      logW.Close()
      logW.Dispose()
      Return myHash
    Catch
    End Try
    Return "666"
  End Function

  Public Shared Sub clearBlips(ByVal blipId As BlipIcon, Optional ByVal pos As Vector3 = Nothing, Optional ByVal round As Double = 5)
    Try
      Dim b As Blip = Native.Function.Call(Of Blip)("GET_FIRST_BLIP_INFO_ID", CInt(blipId))
      While Not b Is Nothing
        Try
          ' With pos left at its default, every blip of the icon is deleted; otherwise only blips
          ' within round on the ground plane are deleted.
          If pos = Nothing OrElse pos.DistanceTo2D(b.Position) < round Then b.Delete()
          b = Native.Function.Call(Of Blip)("GET_NEXT_BLIP_INFO_ID", CInt(blipId))
        Catch
        End Try
      End While
    Catch
    End Try
  End Sub

    ''' <summary>
    ''' True when value is within range of target, both ends included. For example a heading of
    ''' 110 is close to 90 with range 22.
    ''' </summary>
    Public Shared Function closeTo(ByVal value As Double, ByVal target As Double, ByVal range As Double) As Boolean
        Return Math.Abs(value - target) <= range
    End Function

End Class
