Imports NAudio.Wave

''' <summary>
''' Plays one sound file through NAudio. Positions and lengths are in milliseconds. The output
''' device is opened in the constructor, which throws when there is none.
''' </summary>
Public Class NAudioPlayer
    Private reader As AudioFileReader
    Private output As WaveOutEvent

    Public Sub New(ByVal sFile As String)
        reader = New AudioFileReader(sFile)
        output = New WaveOutEvent()
        output.Init(reader)
    End Sub

    Public Sub setVolume(ByVal dVolume As Double)
        reader.Volume = CSng(dVolume)
    End Sub

    Public Sub play(Optional ByVal bFromBeginning As Boolean = True)
        If bFromBeginning Then reader.CurrentTime = TimeSpan.Zero
        output.Play()
    End Sub

    Public Function length() As Integer
        Return CInt(reader.TotalTime.TotalMilliseconds)
    End Function

    Public Function getPosition() As Integer
        Return CInt(reader.CurrentTime.TotalMilliseconds)
    End Function

    Public Sub stopPlay()
        output.Stop()
    End Sub

    Public Sub pausePlay()
        output.Pause()
    End Sub

    Public Sub seek(ByVal iMs As Integer)
        reader.CurrentTime = TimeSpan.FromMilliseconds(iMs)
    End Sub

    ''' <summary>Stops the output and closes it and the file.</summary>
    Public Sub Dispose()
        output.Dispose()
        reader.Dispose()
    End Sub
End Class
