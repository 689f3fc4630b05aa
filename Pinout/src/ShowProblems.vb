''' <summary>
''' Modal dialog that puts problem text from a function monitor and from a loaded profile into one
''' text box, giving each non-empty part its own underlined heading.
''' </summary>
Friend Class ShowProblems

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Friend Sub ShowMessages(ByVal fntext As String, ByVal othertext As String)
        If fntext <> "" Then
            fntext = "Function monitor" & vbCrLf & "----------------" & vbCrLf & fntext
        End If
        If othertext <> "" Then
            othertext = "Loaded profile" & vbCrLf & "--------------" & vbCrLf & othertext
        End If
        ' A line break between the two parts is added only when both are present.
        If fntext <> "" And othertext <> "" Then
            TextBox1.Text = fntext & vbCrLf & othertext
        Else
            TextBox1.Text = fntext & othertext
        End If
        btnClose.Focus()
        Me.ShowDialog()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Focus is set again here once the form is shown, since the earlier call runs before the form
    ''' exists on screen.
    ''' </summary>
    Private Sub ShowProblems_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        btnClose.Focus()
    End Sub
End Class
