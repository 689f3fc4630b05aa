Friend Class SelectDevice
    Dim ret_device As String

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Shows the dialog modally and writes the choice back into read_device. It becomes "" on
    ''' Cancel or Esc, and keeps the input if the window is closed otherwise.
    ''' </summary>
    Friend Sub GetSelected(ByRef read_device As String)
        ret_device = read_device
        Me.ShowDialog()
        read_device = ret_device
    End Sub
    Private Sub SelectDevice_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer = 0
        Dim item_index As Integer = -1
        Dim device As String = ret_device

        ' List entries carry the "Demo_" prefix, so a bare name is prefixed before matching. With
        ' no match nothing is preselected.
        If Strings.Left(device, 5) <> "Demo_" Then
            device = "Demo_" & device
        End If
        For Each item As String In lbDevice.Items
            If item = device Then
                item_index = i
            End If
            i += 1
        Next
        If item_index <> -1 Then
            lbDevice.SelectedIndex = item_index
        End If
    End Sub

    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        'no need to add device name checking - go by return, so returns.dll can be changed without PinOut changing
        If lbDevice.SelectedItem Is Nothing Then
            ' With no selection the dialog stays open.
            Exit Sub
        End If
        ret_device = lbDevice.SelectedItem.ToString
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ret_device = ""
        Me.Close()
    End Sub

End Class
