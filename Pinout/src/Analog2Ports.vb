''' <summary>
''' Builds the on-screen controls for two analog inputs and two analog outputs at run time, and lets
''' callers update them through its overrides of AnalogPort. The constructor runs the designer setup
''' and then Draw. Draw creates each row's label, progress bar and text boxes, and keeps references
''' to them in the protected arrays at indices 0 and 1. Every other member takes a 1-based port
''' number and maps ports 1 and 2 to slots 0 and 1. It ignores any other number, and the getters
''' return an empty string for it.
''' </summary>
Friend Class Analog2Ports
    Inherits AnalogPort

    ''' <summary>
    ''' Each array declared with upper bound 1 holds two controls, one per port. The arrays stay
    ''' Nothing until Draw fills them, so the setters depend on the constructor having run Draw.
    ''' </summary>
    Protected pbAnalogIn(1) As ProgressBar
    Protected tbAnalogIn(1) As TextBox
    Protected tbAnalogInVar(1) As TextBox
    Protected picArrowIn(1) As PictureBox
    Protected tbAttachIn(1) As TextBox
    Protected pbAnalogOut(1) As ProgressBar
    Protected tbAnalogOut(1) As TextBox
    Protected tbAnalogOutVar(1) As TextBox
    ''' <summary>
    ''' Draw runs only after the designer setup, so every array slot is filled before any setter can
    ''' be called.
    ''' </summary>
    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Draw()
    End Sub

    Private Sub Draw()
        Dim lbl As Label
        Dim pic As PictureBox
        Dim pb As ProgressBar
        Dim tb As TextBox
        Dim height As Integer
        Dim vSpacing As Integer
        ' Each pass builds one input row and one output row. Input rows sit at y = 11 + 62 = 73
        ' plus ptr * 62, giving 73 and 135. Output rows sit at 275 plus ptr * 34, giving 275 and
        ' 309.
        For ptr As Integer = 0 To 1
            height = 11
            vSpacing = 62
            height += vSpacing

            'Analog inputs
            'analog in name
            lbl = New Label
            With lbl
                .Location = New Point(47, height + (ptr * vSpacing))
                .Size = New Size(70, 13)
                .Text = "Analog in " & (ptr + 1).ToString
            End With
            Me.Controls.Add(lbl)

            'analog in progress bar
            pb = New ProgressBar
            With pb
                .BorderStyle = BorderStyle.FixedSingle
                .Location = New Point(120, height - 2 + (ptr * vSpacing))
                ' Input bars accept 0 to 65535. ProgressBar throws ArgumentOutOfRangeException for
                ' a Value outside 0 to Maximum, so SetAnInValue must stay in that range.
                .Maximum = 65535
                .Size = New Size(100, 18)
                .TabStop = False
            End With
            Me.Controls.Add(pb)
            pbAnalogIn(ptr) = pb

            'analog in content
            tb = New TextBox
            With tb
                .Location = New Point(229, height - 3 + (ptr * vSpacing))
                .ReadOnly = True
                .Size = New Size(60, 20)
                .TabStop = False
                .TextAlign = HorizontalAlignment.Center
            End With
            Me.Controls.Add(tb)
            tbAnalogIn(ptr) = tb

            'analog in varibale name display
            'analog in variable label
            lbl = New Label
            With lbl
                .Location = New Point(292, height + (ptr * vSpacing))
                .Size = New Size(20, 13)
                .Text = "=>"
            End With
            Me.Controls.Add(lbl)

            'analog in variable name
            tb = New TextBox
            With tb
                .Location = New Point(313, height - 3 + (ptr * vSpacing))
                .ReadOnly = True
                .Size = New Size(60, 20)
                .TabStop = False
                .TextAlign = HorizontalAlignment.Center
            End With
            Me.Controls.Add(tb)
            tbAnalogInVar(ptr) = tb

            'Attach to variable demonstration
            'Arrow
            pic = New PictureBox
            With pic
                .Image = My.Resources.arrow_down
                .Location = New Point(162, height + 14 + (ptr * vSpacing))
                .Size = New Size(16, 16)
                ' The arrow and the attached-variable box below it start hidden, and the
                ' AttachToAnInput setter shows them only for a non-empty name.
                .Visible = False
            End With
            Me.Controls.Add(pic)
            picArrowIn(ptr) = pic

            'Variable that appears below arrow
            tb = New TextBox
            With tb
                .Location = New Point(120, height + 28 + (ptr * vSpacing))
                .ReadOnly = True
                .Size = New Size(100, 20)
                .TabStop = False
                .TextAlign = HorizontalAlignment.Center
                .Visible = False
            End With
            Me.Controls.Add(tb)
            tbAttachIn(ptr) = tb

            'Analog out
            height = 275
            vSpacing = 34
            'analog out name
            lbl = New Label
            With lbl
                .Location = New Point(47, height + (ptr * vSpacing))
                .Size = New Size(70, 13)
                .Text = "Analog out " & (ptr + 1).ToString
            End With
            Me.Controls.Add(lbl)

            'analog out progress bar
            pb = New ProgressBar
            With pb
                .BorderStyle = BorderStyle.FixedSingle
                .Location = New Point(120, height - 2 + (ptr * vSpacing))
                ' Output bars top out at 65520, so SetAnOutValue throws
                ' ArgumentOutOfRangeException for any value above 65520 or below 0.
                .Maximum = 65520
                .Size = New Size(100, 18)
                .TabStop = False
            End With
            Me.Controls.Add(pb)
            pbAnalogOut(ptr) = pb

            'analog out content
            tb = New TextBox
            With tb
                .Location = New Point(229, height - 3 + (ptr * vSpacing))
                .ReadOnly = True
                .Size = New Size(60, 20)
                .TabStop = False
                .TextAlign = HorizontalAlignment.Center
            End With
            Me.Controls.Add(tb)
            tbAnalogOutVar(ptr) = tb

            'analog out variable label
            lbl = New Label
            With lbl
                .Location = New Point(292, height + (ptr * vSpacing))
                .Size = New Size(20, 13)
                .Text = "=>"
            End With
            Me.Controls.Add(lbl)

            'analog out value
            tb = New TextBox
            With tb
                .Location = New Point(313, height - 3 + (ptr * vSpacing))
                .ReadOnly = True
                .Size = New Size(60, 20)
                .TabStop = False
                .TextAlign = HorizontalAlignment.Center
            End With
            Me.Controls.Add(tb)
            tbAnalogOut(ptr) = tb

            ' For ptr 0, the arrow spans y 87 to 103. That overlaps the bar above it (71 to 89)
            ' and the attach box below it (101 to 121) by two pixels each, so sending the arrow to
            ' the back lets both neighbours draw over it.
            picArrowIn(ptr).SendToBack()
        Next
    End Sub

    Friend Overrides Sub SetAnInVar(ByVal ptr As Integer, ByVal value As String)
        ' The range test passes only ports 1 and 2. The tooltip repeats the name so it can be read
        ' when it is wider than the 60-pixel box.
        If ptr > 0 And ptr < 3 Then
            tbAnalogInVar(ptr - 1).Text = value
            Me.ttAna.SetToolTip(tbAnalogInVar(ptr - 1), value)
        End If
    End Sub
    Friend Overrides Function GetAnInVar(ByVal ptr As Integer) As String
        If ptr > 0 And ptr < 3 Then
            Return tbAnalogInVar(ptr - 1).Text
        End If
        Return ""
    End Function
    Friend Overrides Sub SetAnOutVar(ByVal ptr As Integer, ByVal value As String)
        If ptr > 0 And ptr < 3 Then
            tbAnalogOutVar(ptr - 1).Text = value
            Me.ttAna.SetToolTip(tbAnalogOutVar(ptr - 1), value)
        End If
    End Sub
    Friend Overrides Function GetAnOutVar(ByVal ptr As Integer) As String
        If ptr > 0 And ptr < 3 Then
            Return tbAnalogOutVar(ptr - 1).Text
        End If
        Return ""
    End Function
    Friend Overrides Sub SetAnInValue(ByVal ptr As Integer, ByVal value As Integer)
        If ptr > 0 And ptr < 3 Then
            ' The bar and the text are written only when the value changes. Bars start at 0 with
            ' empty text, so a first call with 0 leaves the text box blank.
            If pbAnalogIn(ptr - 1).Value <> value Then
                pbAnalogIn(ptr - 1).Value = value
                tbAnalogIn(ptr - 1).Text = value.ToString
            End If
        End If
    End Sub
    Friend Overrides Sub SetAnOutValue(ByVal ptr As Integer, ByVal value As Integer, ByVal varvalue As Double)
        If ptr > 0 And ptr < 3 Then
            ' The same change test applies here, so a repeated value does not touch either
            ' control.
            If pbAnalogOut(ptr - 1).Value <> value Then
                pbAnalogOut(ptr - 1).Value = value
                tbAnalogOut(ptr - 1).Text = value.ToString
            End If
        End If
    End Sub
    Friend Overrides Property AttachToAnInput(ByVal ptr As Integer) As String
        Get
            'Returns the name of the variable attached to the selected input
            If ptr > 0 And ptr < 3 Then
                Return tbAttachIn(ptr - 1).Text
            End If
            Return ""
        End Get
        Set(ByVal value As String)
            'Hide/unhide the variable and its arrow name when attachment
            If ptr > 0 And ptr < 3 Then
                ' An empty name hides both controls and clears the stored name, so the getter then
                ' returns an empty string for this port.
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

    Friend Overrides Sub AddWarning(ByVal value As String)
        tbWarning.AppendText(value)
        ' Text is only ever appended, never cleared here. Once any non-empty warning arrives, the
        ' box stays visible, while appending only empty strings keeps it hidden.
        If Not tbWarning.Text = "" Then
            tbWarning.Visible = True
        Else
            tbWarning.Visible = False
        End If
    End Sub
End Class
