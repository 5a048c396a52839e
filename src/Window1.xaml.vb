' Plays one audio file at a time through DirectX AudioVideoPlayback in a WPF window. The play
' button opens a file picker, replaces the song field with a new Audio for the chosen file, sets
' the slider range to its duration and starts a timer. Every tick then copies the playback
' position onto the slider and the elapsed, total and remaining time labels. The stop, jump and
' step buttons act on the same song field and swallow exceptions, which covers clicks made before
' any file is open. The sliderPressed flag, True only while the mouse is down on the slider,
' decides whether a slider change seeks the song.
Imports System
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Input
Imports System.Threading
Imports System.Timers
Imports System.Security
Imports System.Security.Permissions
Imports System.Windows.Forms


Partial Public Class Window1

    ''' <summary>
    ''' Nothing until a file opens successfully, and set back to Nothing when a later pick fails;
    ''' every handler here reads it.
    ''' </summary>
    Dim song As Microsoft.DirectX.AudioVideoPlayback.Audio
    ''' <summary>
    ''' Drives TrackTime. It is started on each successful open and never stopped, so ticks keep
    ''' arriving after stop or the end of playback.
    ''' </summary>
    Friend WithEvents tm As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Runs on each tick. Any exception, for example when a later pick failed to open and song is
    ''' Nothing, shows the stopped status and resets the slider to 0.
    ''' </summary>
    Public Sub TrackTime(ByVal sender As Object, ByVal e As System.EventArgs) Handles tm.Tick

        Try
            If (song.Playing) Then
                ' Raises ValueChanged. While sliderPressed is False this only moves the slider and does
                ' not seek.
                songTrack.Value = song.CurrentPosition
                ' Minutes are the floored quotient and seconds the floored remainder padded to two
                ' digits: a Duration of 185.4 gives "3" and "05", shown as 3:05.
                Tmin = Math.Floor(song.Duration / 60).ToString()
                Tsec = Math.Floor(song.Duration Mod 60).ToString("00")
                TTime.Content = Tmin & ":" & Tsec
                Cmin = Math.Floor(song.CurrentPosition / 60).ToString()
                Csec = Math.Floor(song.CurrentPosition Mod 60).ToString("00")
                CTime.Content = Cmin & ":" & Csec
                ' With Duration 185.4 and position 60.9, remaining is 124.5, which shows as 2:04.
                Dim remaining As Double = song.Duration - song.CurrentPosition
                Rmin = Math.Floor(remaining / 60).ToString()
                Rsec = Math.Floor(remaining Mod 60).ToString("00")
                RTime.Content = Rmin & ":" & Rsec
                StLabel.Content = "Status : Playing"
            Else
                StLabel.Content = "Status : Stopped"
            End If
        Catch ex As Exception
            StLabel.Content = "Status : Stopped"
            songTrack.Value = 0
        End Try
    End Sub
    ''' <summary>
    ''' Minute and second text for the three time labels, rebuilt on each tick by TrackTime and read
    ''' nowhere else.
    ''' </summary>
    Dim Tmin As String
    Dim Tsec As String
    Dim Cmin As String
    Dim Csec As String
    Dim Rmin As String
    Dim Rsec As String

    ''' <summary>
    ''' A single dialog instance serves every pick, and its filter is set again on each play click.
    ''' </summary>
    Dim openfile As New System.Windows.Forms.OpenFileDialog

    Private Sub Window1_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        ' The black shadow is the resting look, and the MouseLeave handler restores these same
        ' settings after hover turns it red.
        Dim dropShadowEffect As New System.Windows.Media.Effects.DropShadowBitmapEffect
        dropShadowEffect.Color = Colors.Black
        dropShadowEffect.Direction = 315
        dropShadowEffect.Opacity = 100
        dropShadowEffect.ShadowDepth = 5
        dropShadowEffect.Softness = 34
        Me.playBtn.BitmapEffect = dropShadowEffect
        Me.stopBtn.BitmapEffect = dropShadowEffect
        Me.forwBtn.BitmapEffect = dropShadowEffect
        Me.rewindBtn.BitmapEffect = dropShadowEffect
        Me.nextbtn.BitmapEffect = dropShadowEffect
        Me.prevBtn.BitmapEffect = dropShadowEffect
    End Sub

    Private Sub playBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles playBtn.Click

        openfile.Filter = "Audio Files(*.wav,*.mp3,*.cda)|*.wav;*.mp3;*.cda" ' Set Filter for audio files

        ' Show the Dialog.
        ' If the user clicked OK in the dialog and
        ' an audio file was selected, open it.
        If openfile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            TextBox1.Text = openfile.FileName
            ' The song that is open stops and is released before the new pick replaces it.
            If song IsNot Nothing Then
                song.Stop()
                song.Dispose()
            End If
            ' Each confirmed pick creates a new Audio and assigns it to song. A file that can't be
            ' opened leaves no song, as before any file was opened.
            Try
                song = New Microsoft.DirectX.AudioVideoPlayback.Audio(TextBox1.Text)
            Catch ex As Exception
                song = Nothing
                Exit Sub
            End Try
            ' Slider units are seconds, the same as CurrentPosition, so the timer can copy the
            ' position straight onto the slider.
            songTrack.Maximum = song.Duration
            song.Play()
            ' The interval is in milliseconds, so the labels refresh about 16 times a second.
            tm.Interval = 60
            tm.Start()
            StLabel.Content = "Status : Playing"
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all six buttons. The sender is whichever button the pointer entered, and
    ''' BitmapEffect is set on it by late binding, giving it a red shadow with the same geometry as
    ''' the resting one.
    ''' </summary>
    Private Sub playBtn_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles playBtn.MouseEnter, rewindBtn.MouseEnter, forwBtn.MouseEnter, nextbtn.MouseEnter, prevBtn.MouseEnter, stopBtn.MouseEnter
        Dim dropShadowEffect As New System.Windows.Media.Effects.DropShadowBitmapEffect
        dropShadowEffect.Color = Colors.Red
        dropShadowEffect.Direction = 315
        dropShadowEffect.Opacity = 100
        dropShadowEffect.ShadowDepth = 5
        dropShadowEffect.Softness = 34
        sender.BitmapEffect = dropShadowEffect
    End Sub

    ''' <summary>
    ''' Puts back the black shadow from Window1_Loaded on the button the pointer left.
    ''' </summary>
    Private Sub playBtn_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles playBtn.MouseLeave, rewindBtn.MouseLeave, nextbtn.MouseLeave, forwBtn.MouseLeave, prevBtn.MouseLeave, stopBtn.MouseLeave
        Dim dropShadowEffect As New System.Windows.Media.Effects.DropShadowBitmapEffect
        dropShadowEffect.Color = Colors.Black
        dropShadowEffect.Direction = 315
        dropShadowEffect.Opacity = 100
        dropShadowEffect.ShadowDepth = 5
        dropShadowEffect.Softness = 34
        sender.BitmapEffect = dropShadowEffect
    End Sub
    Private Sub stopBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles stopBtn.Click
        Try
            ' Before any file is open song is Nothing, and the empty Catch ignores the resulting
            ' exception.
            song.Stop()
        Catch ext As Exception
        End Try
    End Sub

    Private Sub nextbtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles nextbtn.Click
        Try
            ' Jumps 10 seconds ahead. If that assignment throws, the position is set to the end
            ' instead, and if that also throws, as when song is Nothing, the click does nothing.
            song.CurrentPosition += 10
        Catch ext As Exception
            Try
                song.CurrentPosition = song.Duration
            Catch ext1 As Exception
            End Try
        End Try
    End Sub

    Private Sub prevBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles prevBtn.Click
        Try
            ' Jumps 10 seconds back, falling back to position 0 when the assignment throws.
            song.CurrentPosition -= 10
        Catch ext As Exception
            Try
                song.CurrentPosition = 0
            Catch ext1 As Exception
            End Try
        End Try
    End Sub

    Private Sub forwBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles forwBtn.Click
        Try
            ' Steps 2 seconds ahead, with the same fallback to the end as nextbtn_Click.
            song.CurrentPosition += 2
        Catch ext As Exception
            Try
                song.CurrentPosition = song.Duration
            Catch ext1 As Exception
            End Try
        End Try
    End Sub

    Private Sub rewindBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles rewindBtn.Click
        Try
            ' Steps 2 seconds back, with the same fallback to 0 as prevBtn_Click.
            song.CurrentPosition -= 2
        Catch ext As Exception
            Try
                song.CurrentPosition = 0
            Catch ext1 As Exception
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' True only between a press and its release on the slider, and False at start.
    ''' </summary>
    Dim sliderPressed As Boolean
    ''' <summary>
    ''' This also fires when the timer writes the slider value. The sliderPressed check keeps those
    ''' updates from being fed back into CurrentPosition.
    ''' </summary>
    Private Sub songTrack_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles songTrack.ValueChanged
        If sliderPressed = True AndAlso song IsNot Nothing Then
            song.CurrentPosition = songTrack.Value
        End If
    End Sub

    ''' <summary>
    ''' The Preview event is raised before the slider handles the press, so the flag is already True
    ''' when the click or drag changes Value and seeks.
    ''' </summary>
    Private Sub songTrack_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles songTrack.PreviewMouseDown
        sliderPressed = True
    End Sub

    ''' <summary>
    ''' After release, ValueChanged events raised by the timer no longer seek.
    ''' </summary>
    Private Sub songTrack_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles songTrack.PreviewMouseUp
        sliderPressed = False
    End Sub
End Class
