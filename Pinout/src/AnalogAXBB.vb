'----------------------------------------------------------------
' AXB BB
' Analog board
Friend Class AnalogAXBB
    Inherits AnalogPort

    ''' <summary>
    ''' Builds the designer controls first, because Draw works on them, then hides the attach
    ''' indicators so that a new board shows no attachments.
    ''' </summary>
    Friend Sub New()
        InitializeComponent()
        Draw()
    End Sub

    Private Sub Draw()
        ' The arrows and attach boxes stay hidden until the AttachToAnInput setter receives a
        ' non-empty name for that input.
        picArrowIn1.Visible = False
        picArrowIn2.Visible = False
        tbAttachIn1.Visible = False
        tbAttachIn2.Visible = False
    End Sub

    ' Analog input variable
    Friend Overrides Sub SetAnInVar(ByVal ptr As Integer, ByVal value As String)
        ' Only pointers 1 and 2 map to input boxes; any other pointer changes nothing. The tooltip
        ' repeats the name so that a long name cut off in the box can still be read.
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
        ' Reached for any pointer other than 1 or 2, so callers get an empty name instead of an
        ' error.
        Return ""
    End Function

    Friend Overrides Sub SetAnOutVar(ByVal ptr As Integer, ByVal value As String)
        ' Analog output variable, in AXBB its not possible to address
        ' more than one analog out
        If ptr = 1 Then
            tbAnOut1Var.Text = value
            ttAna.SetToolTip(tbAnOut1Var, value)
        End If
    End Sub
    Friend Overrides Function GetAnOutVar(ByVal ptr As Integer) As String
        ' The board has a single analog output, so pointer 2 or higher gives an empty name, just
        ' as SetAnOutVar ignores it.
        If ptr = 1 Then Return tbAnOut1Var.Text
        Return ""
    End Function

    'Analog input value (ptr = 1 for one analog input)
    ' ( could be ptr=2 for two analog inputs)
    Friend Overrides Sub SetAnInValue(ByVal ptr As Integer, ByVal value As Integer)
        If ptr = 1 Then
            ' The number box is rewritten only when the bar's value changes, which keeps the two
            ' in step and skips redundant updates when the same reading repeats.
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

    'Analog output value
    Friend Overrides Sub SetAnOutValue(ByVal ptr As Integer, ByVal value As Integer, ByVal varvalue As Double)
        If ptr = 1 Then
            If pbAOut1.Value <> value Then
                pbAOut1.Value = value
                tbAnOut1.Text = value.ToString
            End If
        End If
    End Sub


    'Attach to AnIn1 or AnIn2 port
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
                ' An empty name detaches the input: the arrow and box are hidden and the text is
                ' cleared, so the getter returns "" again.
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

    ' Function to add a warning for devices on this port
    Friend Overrides Sub AddWarning(ByVal value As String)
        ' Warnings accumulate rather than replace each other. Visibility follows the whole text,
        ' so once any non-empty warning is added the box stays shown, while adding "" to an empty
        ' box keeps it hidden.
        tbWarning.AppendText(value)
        If tbWarning.Text <> "" Then
            tbWarning.Visible = True
        Else
            tbWarning.Visible = False
        End If
    End Sub

End Class
