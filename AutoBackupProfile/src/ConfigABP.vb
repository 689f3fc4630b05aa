''' <summary>
''' Settings dialog of the plug-in: the backup folder, whether it is kept relative to the program
''' folder, and how many copies are kept. The fields are read back whatever the result; Cancel
''' leaves them as they came in.
''' </summary>
Public Class ConfigABP
  Inherits Form

  ''' <summary>
  ''' The three public fields carry values both ways: the caller sets them before ShowDialog, Load
  ''' copies them into the controls, and only the OK handler writes the edited values back.
  ''' </summary>
  Public bkpdir As String = ""
  Public relative As Boolean
  Public savelast As Integer

  Private ReadOnly PluginMain As UCCNCplugin
  Friend WithEvents tbFolder As New TextBox
  Friend WithEvents btnBrowse As New Button
  Friend WithEvents cbRelative As New CheckBox
  Friend WithEvents nudSaveLast As New NumericUpDown
  Friend WithEvents btnOK As New Button
  Friend WithEvents btnCancel As New Button

  ''' <summary>
  ''' The constructor only builds the controls. It does not read the public fields, because the
  ''' caller sets them after construction; Load reads them instead.
  ''' </summary>
  Public Sub New(ByVal PluginMain As UCCNCplugin)
    Me.PluginMain = PluginMain
    Text = PluginMain._pluginname + " v" + PluginMain._verstr
    FormBorderStyle = FormBorderStyle.FixedDialog
    MaximizeBox = False
    MinimizeBox = False
    StartPosition = FormStartPosition.CenterScreen
    ClientSize = New Size(420, 130)

    Dim lblFolder As New Label With {.Text = "Backup folder:", .Location = New Point(12, 15), .AutoSize = True}
    tbFolder.Name = "tbFolder"
    btnBrowse.Name = "btnBrowse"
    cbRelative.Name = "cbRelative"
    nudSaveLast.Name = "nudSaveLast"
    btnOK.Name = "btnOK"
    btnCancel.Name = "btnCancel"
    tbFolder.SetBounds(100, 12, 220, 20)
    btnBrowse.SetBounds(330, 10, 78, 23)
    btnBrowse.Text = "Browse..."
    cbRelative.SetBounds(100, 40, 300, 20)
    cbRelative.Text = "Relative to the program folder"
    Dim lblSaveLast As New Label With {.Text = "Keep last (0 = all):", .Location = New Point(12, 70), .AutoSize = True}
    nudSaveLast.SetBounds(130, 68, 70, 20)
    nudSaveLast.Minimum = 0
    nudSaveLast.Maximum = 10000
    btnOK.SetBounds(250, 98, 75, 23)
    btnOK.Text = "OK"
    btnCancel.SetBounds(333, 98, 75, 23)
    btnCancel.Text = "Cancel"
    ' Cancel closes the modal dialog through its DialogResult without running any handler of this
    ' form, so the fields keep the values they came in with.
    btnCancel.DialogResult = DialogResult.Cancel
    ' Enter raises btnOK's Click, so it copies the values back just as the OK button does.
    AcceptButton = btnOK
    CancelButton = btnCancel
    Controls.AddRange(New Control() {lblFolder, tbFolder, btnBrowse, cbRelative, lblSaveLast, nudSaveLast, btnOK, btnCancel})
  End Sub

  Private Sub ConfigABP_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    tbFolder.Text = bkpdir
    cbRelative.Checked = relative
    ' Setting Value below Minimum throws, so a negative count from the caller is shown as 0.
    nudSaveLast.Value = Math.Max(0, savelast)
  End Sub

  Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
    Using fbd As New FolderBrowserDialog
      fbd.SelectedPath = tbFolder.Text
      ' Only an OK in the folder browser replaces the text; otherwise whatever was typed stays.
      If fbd.ShowDialog(Me) = DialogResult.OK Then tbFolder.Text = fbd.SelectedPath
    End Using
  End Sub

  Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
    bkpdir = tbFolder.Text
    relative = cbRelative.Checked
    ' Value is a Decimal limited to 0..10000, so the conversion to Integer always fits.
    savelast = CInt(nudSaveLast.Value)
    ' Setting DialogResult closes the modal form, and ShowDialog then returns OK.
    DialogResult = DialogResult.OK
  End Sub

End Class
