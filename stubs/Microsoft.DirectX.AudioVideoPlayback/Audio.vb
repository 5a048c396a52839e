' Stand-in for Managed DirectX's Microsoft.DirectX.AudioVideoPlayback.Audio. The real class plays
' media through DirectShow, on Windows only, and no package registry serves it; this one lets the
' player build and run without it. It makes no sound: Duration is read from the file by TagLibSharp,
' and CurrentPosition moves on with a clock while playing. On Windows the real assembly, of the same
' name and namespace, can take its place.
Public Class Audio
    Private ReadOnly length As Double
    Private ReadOnly clock As New System.Diagnostics.Stopwatch
    Private setAt As Double

    ' A file that TagLibSharp can't read throws here, as a bad file does for the real class.
    Public Sub New(ByVal fileName As String)
        Using file As TagLib.File = TagLib.File.Create(fileName)
            length = file.Properties.Duration.TotalSeconds
        End Using
    End Sub

    Public ReadOnly Property Duration As Double
        Get
            Return length
        End Get
    End Property

    Public Property CurrentPosition As Double
        Get
            Return Math.Min(setAt + clock.Elapsed.TotalSeconds, length)
        End Get
        Set(ByVal value As Double)
            If value < 0 OrElse value > length Then Throw New ArgumentOutOfRangeException("value")
            setAt = value
            If clock.IsRunning Then clock.Restart() Else clock.Reset()
        End Set
    End Property

    Public ReadOnly Property Playing As Boolean
        Get
            Return clock.IsRunning AndAlso CurrentPosition < length
        End Get
    End Property

    Public Sub Play()
        clock.Start()
    End Sub

    Public Sub [Stop]()
        clock.Stop()
    End Sub

    ' Nothing is held open here to release; a disposed Audio plays no more.
    Public Sub Dispose()
        [Stop]()
    End Sub
End Class
