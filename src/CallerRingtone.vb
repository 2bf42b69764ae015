''' <summary>
''' The ring this computer plays for an incoming call: a sound file, its volume (0-100) and a mute
''' switch, kept in the local settings ([CallerID] RingFile, RingVolume, RingMuted).
''' </summary>
Public Module CallerRingtone

    Private _player As Media.SoundPlayer

    Public Function SoundFile() As String
        Return AppRuntimeSettings.GetSettingValue("CallerID", "RingFile", "")
    End Function

    Public Function Volume() As Integer
        Return Math.Max(0, Math.Min(100, AppRuntimeSettings.GetIntegerSetting("CallerID", "RingVolume", 90)))
    End Function

    Public Function IsMuted() As Boolean
        Return AppRuntimeSettings.GetIntegerSetting("CallerID", "RingMuted", 0) = 1
    End Function

    Public Sub Save(file As String, volume As Integer, muted As Boolean)
        AppRuntimeSettings.SetSettingValue("CallerID", "RingFile", If(file, "").Trim())
        AppRuntimeSettings.SetIntegerSetting("CallerID", "RingVolume", Math.Max(0, Math.Min(100, volume)))
        AppRuntimeSettings.SetIntegerSetting("CallerID", "RingMuted", If(muted, 1, 0))
    End Sub

    ''' <summary>
    ''' Rings until StopSound: the chosen WAV file over and over at the chosen volume, or once the
    ''' system's sound when no WAV file is chosen. Nothing plays when muted or at volume 0.
    ''' </summary>
    Public Sub Play()
        StopSound()
        If IsMuted() OrElse Volume() = 0 Then Return
        Try
            Dim path As String = SoundFile()
            If IO.File.Exists(path) AndAlso path.EndsWith(".wav", StringComparison.OrdinalIgnoreCase) Then
                _player = New Media.SoundPlayer(New IO.MemoryStream(AtVolume(IO.File.ReadAllBytes(path), Volume())))
                _player.PlayLooping()
            Else
                Media.SystemSounds.Asterisk.Play()
            End If
        Catch
            ' A machine without sound output rings silently.
        End Try
    End Sub

    Public Sub StopSound()
        If _player Is Nothing Then Return
        Try
            _player.Stop()
            _player.Dispose()
        Catch
        End Try
        _player = Nothing
    End Sub

    ''' <summary>
    ''' The WAV file with its 16-bit PCM samples scaled to the volume; other sample formats are left
    ''' as they are.
    ''' </summary>
    Private Function AtVolume(wave As Byte(), volume As Integer) As Byte()
        Dim result As Byte() = CType(wave.Clone(), Byte())
        Dim bits As Integer = 0
        Dim at As Integer = 12
        While at + 8 <= result.Length
            Dim id As String = Text.Encoding.ASCII.GetString(result, at, 4)
            Dim size As Integer = BitConverter.ToInt32(result, at + 4)
            If id = "fmt " Then bits = BitConverter.ToInt16(result, at + 22)
            If id = "data" AndAlso bits = 16 Then
                For i As Integer = at + 8 To Math.Min(result.Length, at + 8 + size) - 2 Step 2
                    Dim sample As Integer = BitConverter.ToInt16(result, i) * volume \ 100
                    result(i) = CByte(sample And &HFF)
                    result(i + 1) = CByte((sample >> 8) And &HFF)
                Next
            End If
            at += 8 + size + (size And 1)
        End While
        Return result
    End Function

End Module
