''' <summary>
''' Shows four analog input ports and four analog output ports as rows of generated controls, and
''' overrides the port-access members of AnalogPort. The constructor calls Draw once, which fills
''' eight control arrays indexed 0 to 3. Every later setter and getter reads or writes those arrays,
''' so Draw must run before any of them. Callers pass port numbers 1 to 4, which map to array index
''' ptr - 1. Other numbers are ignored by setters, and getters return an empty string for them.
''' Input rows can also show an arrow and a box naming an attached variable, switched on and off
''' through the default property.
''' </summary>
Friend Class Analog4Ports
    Inherits AnalogPort

#Region "Variables"
    ''' <summary>
    ''' An upper bound of 3 gives each array four elements, one per port.
    ''' </summary>
    Protected pbAnalogIn(3) As ProgressBar 'ProgressBar displays the value of the analog port.
    Protected tbAnalogIn(3) As TextBox 'Textbox displays the raw value of the analog port.
    Protected tbAnalogInVar(3) As TextBox 'Textbox displays the value of the attached variables.
    Protected picArrowIn(3) As PictureBox 'contains the arrow pictures
    Protected tbAttachIn(3) As TextBox 'Textbox displays the name of the attached variable
    Protected pbAnalogOut(3) As ProgressBar 'ProgressBar displays the value of the analog port.
    Protected tbAnalogOut(3) As TextBox 'Textbox displays the raw value of the analog port.
    Protected tbAnalogOutVar(3) As TextBox 'Textbox displays the value of the attached variable.
#End Region

#Region "Constructor/Drawing"
    '*Analog constructor. 
    Friend Sub New()
        MyBase.New()

        InitializeComponent()
        ' Draw runs after InitializeComponent, so its rows are added to Controls after whatever
        ' that call creates.
        Draw()
    End Sub

    Private Sub Draw()
        Dim label As Label
        Dim arrow As PictureBox
        Dim pb As ProgressBar
        Dim tb As TextBox
        Dim xpos, ypos As Integer

        ' Each pass builds the input row and the output row for one port. Despite its name, xpos
        ' holds the vertical step between rows. Inputs start at y 11 with a step of 62, so port 3
        ' (lp = 2) sits at y 135. Outputs start at y 275 with a step of 34, so port 3 sits at y
        ' 343.
        For lp As Integer = 0 To 3
            'Row 1 Analog in col1 ypos = 11. offset to next position ypos += 62
            ypos = 11
            xpos = 62
            'Port number label
            label = New Label
            With label
                .Location = New System.Drawing.Point(47, ypos + lp * xpos)
                .Size = New System.Drawing.Size(70, 13)
                .Text = "Analog in " & (lp + 1).ToString
            End With
            Me.Controls.Add(label)
            'Bar
            pb = New ProgressBar
            With pb
                .BorderStyle = BorderStyle.FixedSingle
                .Location = New System.Drawing.Point(120, ypos - 2 + lp * xpos)
                ' The input bar spans 0 to 65535, the full unsigned 16-bit range, and SetAnInValue
                ' must stay within it.
                .Maximum = 65535
                .Size = New System.Drawing.Size(100, 18)
                .TabStop = False
            End With
            Me.Controls.Add(pb)
            pbAnalogIn(lp) = pb
            'Value box 
            tb = New TextBox
            With tb
                .Location = New System.Drawing.Point(229, ypos - 3 + lp * xpos)
                .ReadOnly = True
                .Size = New System.Drawing.Size(60, 20)
                .TabStop = False
                .TextAlign = HorizontalAlignment.Center
            End With
            Me.Controls.Add(tb)
            tbAnalogIn(lp) = tb
            'Label
            label = New Label
            With label
                .Location = New System.Drawing.Point(292, ypos + lp * xpos)
                .Size = New System.Drawing.Size(20, 13)
                .Text = "=>"
            End With
            Me.Controls.Add(label)
            'Scaled Value box 
            tb = New TextBox
            With tb
                .Location = New System.Drawing.Point(313, ypos - 3 + lp * xpos)
                .ReadOnly = True
                .Size = New System.Drawing.Size(60, 20)
                .TabStop = False
                .TextAlign = HorizontalAlignment.Center
            End With
            Me.Controls.Add(tb)
            tbAnalogInVar(lp) = tb
            'draw arrow
            arrow = New PictureBox
            With arrow
                ' The arrow stays hidden until AttachToAnInput is set to a non-empty name.
                .Image = My.Resources.arrow_down
                .Location = New System.Drawing.Point(162, ypos + 14 + lp * xpos)
                .Size = New System.Drawing.Size(16, 16)
                .Visible = False
            End With
            Me.Controls.Add(arrow)
            picArrowIn(lp) = arrow
            'draw Attachment in box
            tb = New TextBox
            With tb
                ' The attachment box sits 28 pixels below the row, under the bar, with the arrow
                ' filling the gap between them.
                .Location = New System.Drawing.Point(120, ypos + 28 + lp * xpos)
                .ReadOnly = True
                .Size = New System.Drawing.Size(100, 20)
                .TabStop = False
                .TextAlign = HorizontalAlignment.Center
                .Visible = False
            End With
            Me.Controls.Add(tb)
            tbAttachIn(lp) = tb


            'Row 2  col1 ypos = 275. offset to next position ypos += 34
            ypos = 275
            xpos = 34
            'Port number label
            label = New Label
            With label
                .Location = New System.Drawing.Point(47, ypos + lp * xpos)
                .Size = New System.Drawing.Size(70, 13)
                .Text = "Analog out " & (lp + 1).ToString
            End With
            Me.Controls.Add(label)
            'Bar
            pb = New ProgressBar
            With pb
                .BorderStyle = BorderStyle.FixedSingle
                .Location = New System.Drawing.Point(120, ypos - 2 + lp * xpos)
                ' The output bar tops out at 65520, so SetAnOutValue must stay within 0 to 65520.
                .Maximum = 65520
                .Size = New System.Drawing.Size(100, 18)
                .TabStop = False
            End With
            Me.Controls.Add(pb)
            pbAnalogOut(lp) = pb
            'Variable value box
            tb = New TextBox
            ' The output row reverses the input order of its boxes: the variable value is at x 229
            ' and the raw value at x 313.
            With tb
                .Location = New System.Drawing.Point(229, ypos - 3 + lp * xpos)
                .ReadOnly = True
                .Size = New System.Drawing.Size(60, 20)
                .TabStop = False
                .TextAlign = HorizontalAlignment.Center
            End With
            Me.Controls.Add(tb)
            tbAnalogOutVar(lp) = tb
            'Label
            label = New Label
            With label
                .Location = New System.Drawing.Point(292, ypos + lp * xpos)
                .Size = New System.Drawing.Size(20, 13)
                .Text = "=>"
            End With
            Me.Controls.Add(label)
            'Raw value box 
            tb = New TextBox
            With tb
                .Location = New System.Drawing.Point(313, ypos - 3 + lp * xpos)
                .ReadOnly = True
                .Size = New System.Drawing.Size(60, 20)
                .TabStop = False
                .TextAlign = HorizontalAlignment.Center
            End With
            Me.Controls.Add(tb)
            tbAnalogOut(lp) = tb

            'Move arrow icons to the back
            picArrowIn(lp).SendToBack()

        Next
    End Sub
#End Region

#Region "Internal Variables"
    '* Set variable to port
    Friend Overrides Sub SetAnInVar(ByVal ptr As Integer, ByVal value As String)
        ' Port numbers outside 1 to 4 are silently ignored.
        If ptr > 0 And ptr < 5 Then
            tbAnalogInVar(ptr - 1).Text = value
            ' The tooltip repeats the text, so the full value can be read when it is wider than
            ' the 60-pixel box.
            ttAna.SetToolTip(tbAnalogInVar(ptr - 1), value)
        End If
    End Sub

    '* Get variable to port
    Friend Overrides Function GetAnInVar(ByVal ptr As Integer) As String
        If ptr > 0 And ptr < 5 Then
            Return tbAnalogInVar(ptr - 1).Text
        End If
        ' An out-of-range port reads as an empty string, the same as a port with no variable text.
        Return ""
    End Function

    '*Set Variable to port
    Friend Overrides Sub SetAnOutVar(ByVal ptr As Integer, ByVal value As String)
        If ptr > 0 And ptr < 5 Then
            tbAnalogOutVar(ptr - 1).Text = value
            ttAna.SetToolTip(tbAnalogOutVar(ptr - 1), value)
        End If
    End Sub

    '* Get variable to port
    Friend Overrides Function GetAnOutVar(ByVal ptr As Integer) As String
        If ptr > 0 And ptr < 5 Then
            Return tbAnalogOutVar(ptr - 1).Text
        End If
        Return ""

    End Function
#End Region

#Region "Internal values"
    '* Set the input value to the visual port.
    Friend Overrides Sub SetAnInValue(ByVal ptr As Integer, ByVal value As Integer)
        If ptr > 0 And ptr < 5 Then
            ' The bar and the text are only rewritten when the value changes, and always together,
            ' so the text mirrors the bar. A value outside 0 to 65535 makes ProgressBar raise
            ' ArgumentOutOfRangeException.
            If pbAnalogIn(ptr - 1).Value <> value Then
                pbAnalogIn(ptr - 1).Value = value
                tbAnalogIn(ptr - 1).Text = value.ToString
            End If
        End If
    End Sub

    '* Set the output value to the visual port.
    Friend Overrides Sub SetAnOutValue(ByVal ptr As Integer, ByVal value As Integer, ByVal varvalue As Double)
        If ptr > 0 And ptr < 5 Then
            ' This works like the input case, but the bar's limit is 65520. Only the raw value box
            ' is updated here; the variable box is set by SetAnOutVar.
            If pbAnalogOut(ptr - 1).Value <> value Then
                pbAnalogOut(ptr - 1).Value = value
                tbAnalogOut(ptr - 1).Text = value.ToString
            End If
        End If
    End Sub
#End Region

#Region "Internal Attachment"
    '* Set attachment to in port variable 
    Default Friend Overrides Property AttachToAnInput(ByVal ptr As Integer) As String
        Get
            ' Through the default property, instance(2) reads port 2's attachment name.
            If ptr > 0 And ptr < 5 Then
                Return tbAttachIn(ptr - 1).Text
            End If
            Return ""
        End Get
        Set(ByVal value As String)
            'show attached ports
            If ptr > 0 And ptr < 5 Then
                ' An empty name detaches the port: the arrow and the box are hidden and the text
                ' is cleared, so the getter returns "" again. Any other name shows both. For
                ' example, instance(2) = "x" shows port 2's arrow and a box reading x.
                If value = "" Then
                    picArrowIn(ptr - 1).Visible = False
                    tbAttachIn(ptr - 1).Visible = False
                    tbAttachIn(ptr - 1).Text = ""
                Else
                    picArrowIn(ptr - 1).Visible = True
                    tbAttachIn(ptr - 1).Visible = True
                    tbAttachIn(ptr - 1).Text = value
                End If
            End If
        End Set
    End Property
#End Region

    '* Add warning
    '**************************
    Friend Overrides Sub AddWarning(ByVal value As String)
        ' Text is appended without a separator, so callers must supply their own line breaks.
        ' Nothing here removes text, so once any non-empty warning arrives the box stays visible.
        ' Appending "" to an empty box leaves it hidden.
        tbWarning.AppendText(value)
        If tbWarning.Text <> "" Then
            tbWarning.Visible = True
        Else
            tbWarning.Visible = False
        End If
    End Sub
End Class
