' Stand-in for the media player's ActiveX control, which needs COM and the player program. It plays
' no sound: it keeps the file, the play state and the volume, and draws them as a line of text on
' its face. The title and artist are read from the file's tags through TagLibSharp.
Public Class AxWindowsMediaPlayer
    Inherits System.Windows.Forms.Control
    Implements System.ComponentModel.ISupportInitialize

    Private mURL As String = ""
    Private mState As String = "Stopped"

    Public Property OcxState As System.Windows.Forms.AxHost.State
    Public ReadOnly Property Ctlcontrols As New PlayerControls(Me)
    Public ReadOnly Property settings As New PlayerSettings(Me)

    Public Property URL As String
        Get
            Return mURL
        End Get
        Set(ByVal value As String)
            mURL = value
            ShowState("Stopped")
        End Set
    End Property

    Public ReadOnly Property currentMedia As Media
        Get
            Return New Media(mURL)
        End Get
    End Property

    Friend Sub ShowState(ByVal state As String)
        mState = state
        Text = mState & "  " & IO.Path.GetFileName(mURL) & "  volume " & settings.volume
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        e.Graphics.DrawString(Text, Font, System.Drawing.Brushes.Black, 4, 4)
    End Sub

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        ShowState(mState)
    End Sub

    Public Class PlayerControls
        Private ReadOnly mPlayer As AxWindowsMediaPlayer

        Friend Sub New(ByVal player As AxWindowsMediaPlayer)
            mPlayer = player
        End Sub

        Public ReadOnly Property currentItem As Media
            Get
                Return mPlayer.currentMedia
            End Get
        End Property

        Public Sub play()
            mPlayer.ShowState("Playing")
        End Sub

        Public Sub pause()
            mPlayer.ShowState("Paused")
        End Sub

        Public Sub [stop]()
            mPlayer.ShowState("Stopped")
        End Sub

        Public Sub fastForward()
            mPlayer.ShowState("Fast forward")
        End Sub

        Public Sub fastReverse()
            mPlayer.ShowState("Fast reverse")
        End Sub
    End Class

    Public Class PlayerSettings
        Private ReadOnly mPlayer As AxWindowsMediaPlayer
        Private mVolume As Integer = 50

        Friend Sub New(ByVal player As AxWindowsMediaPlayer)
            mPlayer = player
        End Sub

        Public Property volume As Integer
            Get
                Return mVolume
            End Get
            Set(ByVal value As Integer)
                mVolume = Math.Max(0, Math.Min(100, value))
                mPlayer.ShowState(mPlayer.mState)
            End Set
        End Property
    End Class

    Public Class Media
        Private ReadOnly mFile As String

        Friend Sub New(ByVal file As String)
            mFile = file
        End Sub

        ' Title or Artist from the file's tags; empty when there is no file or no such tag.
        Public Function getItemInfo(ByVal name As String) As String
            If Not IO.File.Exists(mFile) Then Return ""
            Using tags As TagLib.File = TagLib.File.Create(mFile)
                If name = "Title" Then Return If(tags.Tag.Title, "")
                If name = "Artist" Then Return If(tags.Tag.FirstPerformer, "")
            End Using
            Return ""
        End Function
    End Class
End Class
