''' <summary>
''' Plays a .wav file without waiting for its end. A file that isn't there plays nothing, and the
''' check is only a file look-up, so the many contact sounds of the automatic player stay cheap.
''' </summary>
Public Class SoundClass
    Public Sub PlaySoundFile(ByVal fichier As String)
        If Not System.IO.File.Exists(fichier) Then Return
        Dim lecteur As New System.Media.SoundPlayer(fichier)
        lecteur.Play()
    End Sub
End Class
