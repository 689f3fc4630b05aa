''' <summary>
''' The help window: shows Documentation\Probe_help.mht, at the anchor that follows a "#" in the
''' path, or says that the file is missing.
''' </summary>
Friend Class InfoForm
    Inherits Form

    Private ReadOnly Plugin As UCCNCplugin
    Private ReadOnly MessageLabel As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
    Private Browser As WebBrowser
    Private HelpFile As String = ""
    Private HelpAnchor As String = ""

    Public Sub New(ByVal plugin As UCCNCplugin)
        Me.Plugin = plugin
        Text = "Probing help"
        Size = New Size(900, 700)
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(MessageLabel)
    End Sub

    Friend Sub SetInfo(ByVal path As String)
        Dim hash As Integer = path.IndexOf("#"c)
        HelpFile = If(hash >= 0, path.Substring(0, hash), path)
        HelpAnchor = If(hash >= 0, path.Substring(hash), "")
        If IO.File.Exists(HelpFile) Then
            MessageLabel.Text = ""
            If IsHandleCreated Then ShowHelpFile()
        Else
            MessageLabel.Text = "The help file " & HelpFile & " is missing."
            Plugin.DebugInfo(MessageLabel.Text)
        End If
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If MessageLabel.Text = "" Then ShowHelpFile()
    End Sub

    ''' <summary>
    ''' The browser is made on the thread that shows the window, since the dialog is shown from a
    ''' thread of its own.
    ''' </summary>
    Private Sub ShowHelpFile()
        If Browser Is Nothing Then
            Browser = New WebBrowser With {.Dock = DockStyle.Fill}
            Controls.Add(Browser)
            Browser.BringToFront()
        End If
        Browser.Navigate(New Uri(HelpFile).AbsoluteUri & HelpAnchor)
    End Sub

End Class
