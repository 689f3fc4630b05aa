' Shows a panel with two analog inputs and two analog outputs, implementing the members that
' AnalogPort lets it override. Every accessor picks channel 1 or 2 from ptr. Setters ignore any
' other ptr, and getters return an empty string for it. Each channel pairs a variable-name text
' box, whose tooltip repeats the name, with a progress bar and a numeric text box. Input
' attachment labels and their arrows start hidden and appear only once a non-empty attachment is
' assigned.
Imports System.Windows.Forms
Class Analog300
    Inherits AnalogPort

    Friend Sub New()
        InitializeComponent()
        ' Draw runs after InitializeComponent because the controls it hides exist only once that
        ' call has built them.
        Draw()
    End Sub

    ''' <summary>
    ''' Sets the starting state: both input attachment arrows and labels are hidden, the same state
    ''' the AttachToAnInput setter produces for an empty attachment.
    ''' </summary>
    Private Sub Draw()
        picArrowIn1.Visible = False
        picArrowIn2.Visible = False
        tbAttachIn1.Visible = False
        tbAttachIn2.Visible = False
    End Sub
    Friend Overrides Sub SetAnInVar(ByVal ptr As Integer, ByVal value As String)
        If ptr = 1 Then
            tbAnIn1Var.Text = value
            ttAna.SetToolTip(tbAnIn1Var, value)
        ElseIf ptr = 2 Then
            tbAnIn2Var.Text = value
            ttAna.SetToolTip(tbAnIn2Var, value)
        End If
    End Sub
    Friend Overrides Function GetAnInVar(ByVal ptr As Integer) As String
        If ptr = 1 Then
            Return tbAnIn1Var.Text
        ElseIf ptr = 2 Then
            Return tbAnIn2Var.Text
        End If
        Return ""
    End Function
    Friend Overrides Sub SetAnOutVar(ByVal ptr As Integer, ByVal value As String)
        If ptr = 1 Then
            tbAnOut1Var.Text = value
            ttAna.SetToolTip(tbAnOut1Var, value)
        ElseIf ptr = 2 Then
            tbAnOut2Var.Text = value
            ttAna.SetToolTip(tbAnOut2Var, value)
        End If
    End Sub
    Friend Overrides Function GetAnOutVar(ByVal ptr As Integer) As String
        If ptr = 1 Then
            Return tbAnOut1Var.Text
        ElseIf ptr = 2 Then
            Return tbAnOut2Var.Text
        End If
        Return ""
    End Function
    ''' <summary>
    ''' A write is skipped when the bar already shows the value, so repeated identical readings
    ''' leave the text box untouched. A value outside the bar's Minimum to Maximum range makes
    ''' ProgressBar.Value throw.
    ''' </summary>
    Friend Overrides Sub SetAnInValue(ByVal ptr As Integer, ByVal value As Integer)
        If ptr = 1 Then
            If pbAIn1.Value <> value Then
                pbAIn1.Value = value
                tbAnIn1.Text = value.ToString
            End If
        ElseIf ptr = 2 Then
            If pbAIn2.Value <> value Then
                pbAIn2.Value = value
                tbAnIn2.Text = value.ToString
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same change-only update as SetAnInValue, applied to the output bars and text boxes.
    ''' </summary>
    Friend Overrides Sub SetAnOutValue(ByVal ptr As Integer, ByVal value As Integer, ByVal varvalue As Double)
        If ptr = 1 Then
            If pbAOut1.Value <> value Then
                pbAOut1.Value = value
                tbAnOut1.Text = value.ToString
            End If
        ElseIf ptr = 2 Then
            If pbAOut2.Value <> value Then
                pbAOut2.Value = value
                tbAnOut2.Text = value.ToString
            End If
        End If
    End Sub
    ''' <summary>
    ''' This is the default property, so port(1) = "X" sets input 1's attachment. Assigning ""
    ''' clears the text and hides both the arrow and the label, and any other text shows them.
    ''' </summary>
    Default Friend Overrides Property AttachToAnInput(ByVal ptr As Integer) As String
        Get
            If ptr = 1 Then
                Return tbAttachIn1.Text
            ElseIf ptr = 2 Then
                Return tbAttachIn2.Text
            End If
            Return ""
        End Get
        Set(ByVal value As String)
            If ptr = 1 Then
                If value = "" Then
                    picArrowIn1.Visible = False
                    tbAttachIn1.Visible = False
                    tbAttachIn1.Text = ""
                Else
                    picArrowIn1.Visible = True
                    tbAttachIn1.Visible = True
                    tbAttachIn1.Text = value
                End If
            ElseIf ptr = 2 Then
                If value = "" Then
                    picArrowIn2.Visible = False
                    tbAttachIn2.Visible = False
                    tbAttachIn2.Text = ""
                Else
                    picArrowIn2.Visible = True
                    tbAttachIn2.Visible = True
                    tbAttachIn2.Text = value
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Warnings accumulate because text is appended, never replaced, so once non-empty text is
    ''' added the box stays visible. For example, AddWarning("") on an empty box leaves it hidden.
    ''' </summary>
    Friend Overrides Sub AddWarning(ByVal value As String)
        tbWarning.AppendText(value)
        If tbWarning.Text <> "" Then
            tbWarning.Visible = True
        Else
            tbWarning.Visible = False
        End If
    End Sub

End Class
