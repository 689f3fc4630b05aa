''' <summary>
''' Displays a 17-pin digital port as two columns of LED pictures and read-only text boxes, and
''' keeps a state flag and a direction flag for each pin. Callers address pins 1 to 17. Each
''' accessor range-checks the pin and maps it to array index pin minus one; out of range, it logs to
''' the console and returns a default. Direction decides the colour of a lit LED and the tooltip
''' prefix. Draw builds all controls once in the constructor, so later calls only change existing
''' controls.
''' </summary>
Friend Class UB1Port
    Inherits DigitalPort

    ''' <summary>
    ''' Each array has upper bound 16, so it holds 17 entries, indices 0 to 16, one per pin.
    ''' </summary>
    Protected LEDs(16) As PictureBox
    Protected LEDStates(16) As Boolean
    Protected IsOutput(16) As Boolean
    Protected Info(16) As TextBox

    Friend Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Draw()
    End Sub

    ''' <summary>
    ''' Runs once from the constructor after InitializeComponent; every LED starts off and each pin
    ''' gets its default direction.
    ''' </summary>
    Private Sub Draw()
        Dim y As Integer
        Dim i As Integer
        For i = 0 To 16
            ' Rows repeat every 9 pins: for index 10, y = 48 + (10 Mod 9) * 32 = 80, the second
            ' row of the right column.
            y = 48 + (i Mod 9) * 32
            LEDStates(i) = False
            ' Indices 9 to 12 and 14 (pins 10 to 13 and 15) start as inputs; all others start as
            ' outputs.
            If ((i >= 9) And (i <= 12)) Or (i = 14) Then
                IsOutput(i) = False
            Else
                IsOutput(i) = True
            End If

            ' Create the LED for Pin i
            LEDs(i) = New PictureBox
            With LEDs(i)
                ' Indices 0 to 8 go in the left column at x 19 and the rest in the right column at
                ' x 240; each LED sits one pixel above its text box.
                .Location = New System.Drawing.Point(IIf(i < 9, 19, 240), y - 1)
                .Image = My.Resources.LEDOff
                .Size = New System.Drawing.Size(16, 16)
            End With
            Me.Controls.Add(LEDs(i))

            ' Create the input for Pin i
            Info(i) = New TextBox
            With Info(i)
                .BorderStyle = BorderStyle.None
                .Location = New System.Drawing.Point(IIf(i < 9, 41, 262), y)
                .Multiline = True
                .ReadOnly = True
                .Size = New System.Drawing.Size(151, 26)
                .TabStop = False
                .Text = ""
            End With
            Me.Controls.Add(Info(i))
        Next
    End Sub

    ''' <summary>
    ''' Clears the text and turns off the LED of pins 1 to 17; SetLED skips pins that are already
    ''' off.
    ''' </summary>
    Friend Overrides Sub Reset()
        Dim i As Integer
        For i = 1 To 17
            SetInfo(i, "")
            SetLED(i, False)
        Next
    End Sub

    Friend Overrides Sub SetLED(ByVal ptr As Integer, ByVal state As Boolean)
        If (ptr > 0) And (ptr < 18) Then
            ' The image is swapped only when the state changes, so repeated calls with the same
            ' state do no drawing.
            If LEDStates(ptr - 1) <> state Then
                LEDStates(ptr - 1) = state
                If state Then
                    ' Red for an output, green for an input, using the direction at the moment the
                    ' LED turns on; a later direction change leaves a lit LED's image as it is.
                    LEDs(ptr - 1).Image = IIf((IsOutput(ptr - 1)), My.Resources.LEDRed, My.Resources.LEDGreen)
                Else
                    LEDs(ptr - 1).Image = My.Resources.LEDOff
                End If
            End If
        Else
            Console.WriteLine("Pinout: SetLED - index (" & ptr.ToString & ") out of range")
        End If
    End Sub

    Friend Overrides Function GetLED(ByVal ptr As Integer) As Boolean
        If (ptr > 0) And (ptr < 18) Then
            Return LEDStates(ptr - 1)
        Else
            Console.WriteLine("Pinout: GetLED - index (" & ptr.ToString & ") out of range")
            Return False
        End If
    End Function

    Friend Overrides Sub SetInfo(ByVal ptr As Integer, ByVal value As String)
        If (ptr > 0) And (ptr < 18) Then
            Info(ptr - 1).Text = value
            ' The tooltip repeats the text after the pin's current direction, e.g. "[Input]
            ' value".
            ttInfo.SetToolTip(Info(ptr - 1), "[" + IIf(IsOutput(ptr - 1), "Output", "Input") + "] " + value)
        Else
            Console.WriteLine("Pinout: SetInfo - index (" & ptr.ToString & ") out of range")
        End If
    End Sub

    Friend Overrides Function GetInfo(ByVal ptr As Integer) As String
        If (ptr > 0) And (ptr < 18) Then
            Return Info(ptr - 1).Text
        Else
            Console.WriteLine("Pinout: GetInfo - index (" & ptr.ToString & ") out of range")
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Sets entries 1 to 8 (pins 2 to 9) to input and leaves every other pin unchanged; LED images
    ''' are not redrawn here.
    ''' </summary>
    Friend Overrides Sub SetAsInputPort()
        Dim i As Integer
        For i = 1 To 8
            IsOutput(i) = False
        Next
    End Sub

    Friend Overrides Sub SetAsOutputPort()
        Dim i As Integer
        For i = 1 To 8
            IsOutput(i) = True
        Next
    End Sub

    ''' <summary>
    ''' Out-of-range pins report Input as the default.
    ''' </summary>
    Friend Overrides Function GetPinDir(ByVal ptr As Integer) As DigitalPort.IO
        If (ptr > 0) And (ptr < 18) Then
            Return IIf((IsOutput(ptr - 1)), IO.Output, IO.Input)
        Else
            Console.WriteLine("Pinout: GetPinDir - index (" & ptr.ToString & ") out of range")
            Return DigitalPort.IO.Input
        End If
    End Function

    Friend Overrides Sub SetPinColor(ByVal ptr As Integer, ByVal color As System.Drawing.Color)
        If (ptr > 0) And (ptr < 18) Then
            Info(ptr - 1).BackColor = color
        Else
            Console.WriteLine("Pinout: SetPinColor - index (" & ptr.ToString & ") out of range")
        End If
    End Sub

End Class
