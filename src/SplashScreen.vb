'Splash screen shown at start with the licence message (frmOptions.ShowSplashScreen)
Public Class SplashScreen
    Inherits System.Windows.Forms.Form

    Private lblMessage As New Label

    ''' <summary>
    ''' Borderless, centred, off the taskbar, 300 by 120; the label fills the client area, so the
    ''' message stays centred whatever its length.
    ''' </summary>
    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.None
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ShowInTaskbar = False
        Me.ClientSize = New System.Drawing.Size(300, 120)
        Me.Text = "Prevent Screen Saver"
        lblMessage.Dock = DockStyle.Fill
        lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Controls.Add(lblMessage)
    End Sub

    ''' <summary>
    ''' Reads and writes the label's text directly, so the message can be set before or after the
    ''' form shows.
    ''' </summary>
    Public Property CustomMessage() As String
        Get
            Return lblMessage.Text
        End Get
        Set(ByVal Value As String)
            lblMessage.Text = Value
        End Set
    End Property
End Class
