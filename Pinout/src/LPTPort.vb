''' <summary>
''' Shows a 26-pin parallel port connector on a form. Each pin gets an LED picture and a read-only
''' text box, created in Draw from the constructor. Callers address pins by 1-based number, and each
''' method subtracts one to get the array index; numbers out of range are written to the console and
''' either ignored or answered with a default. Pins 1 to 17 carry an on/off state and an
''' input/output direction, which set the lit LED colour and the tooltip. Pins 18 to 26 are fixed
''' ground and +5V labels. SetDB25 and SetLPT switch the connector picture and move the second
''' column between the 25-pin and 26-pin layouts.
''' </summary>
Friend Class LPTPort
    Inherits Pinout.DigitalPort

    Protected LEDs(25) As PictureBox
    ''' <summary>
    ''' Indices 0 to 16 stand for pins 1 to 17; only these pins have a state and a direction.
    ''' </summary>
    Protected LEDStates(16) As Boolean
    Protected IsOutput(16) As Boolean
    Protected Info(25) As TextBox
    Protected _isDB25 As Boolean = False

    Friend Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Draw the port
        Draw()
    End Sub

    Private Sub Draw()
        Dim y As Integer
        For pin As Integer = 0 To 25
            ' Pins fill two columns of 13, counted upward from y = 400; for example, index 14 is
            ' row 1, so it lands at y = 368 in the second column.
            y = 400 - ((pin Mod 13) * 32)       'coordinate
            If pin < 17 Then
                LEDStates(pin) = False
                ' Indices 9 to 12 and 14 (pins 10 to 13 and 15) start as inputs, and every other
                ' pin up to 17 starts as an output.
                If ((pin >= 9) And (pin <= 12)) Or pin = 14 Then
                    IsOutput(pin) = False
                Else
                    IsOutput(pin) = True
                End If
            End If
            'draw the LED
            LEDs(pin) = New PictureBox()
            With LEDs(pin)
                ' The first 13 pins go in the column with LEDs at x = 260 and the rest at x = 160;
                ' each LED sits one pixel above its text.
                .Location = New Point(IIf(pin < 13, 260, 160), y - 1)
                ' Power and ground pins show a fixed power image, which SetLED never changes
                ' because it only accepts pins 1 to 17.
                .Image = IIf(pin < 17, My.Resources.LEDOff, My.Resources.LEDPower)
                .Size = New System.Drawing.Size(16, 16)
            End With
            Me.Controls.Add(LEDs(pin))

            'Add the textbox
            Info(pin) = New TextBox()
            With Info(pin)
                .BorderStyle = BorderStyle.None
                .Location = New Point(IIf(pin < 13, 282, 3), y)
                .Multiline = True
                .ReadOnly = True
                .Size = New System.Drawing.Size(151, 26)
                .TabStop = False
                If pin < 17 Then
                    .Text = ""
                    ttInfo.SetToolTip(Info(pin), "[Pin " + (pin + 1).ToString + ", " + IIf(IsOutput(pin), "Output", "Input") + "]")
                Else
                    ' Index 25 is pin 26, the only +5V pin; indices 17 to 24 (pins 18 to 25) are
                    ' ground.
                    If pin = 25 Then
                        .Text = "+5V"
                        ttInfo.SetToolTip(Info(pin), "[Pin " + (pin + 1).ToString + "] +5V")
                    Else
                        .Text = "GND"
                        ttInfo.SetToolTip(Info(pin), "[Pin " + (pin + 1).ToString + "] GND")
                    End If
                End If
                .TextAlign = IIf(pin < 13, HorizontalAlignment.Left, HorizontalAlignment.Right)
            End With
            Me.Controls.Add(Info(pin))

        Next
    End Sub

    Friend Overrides Sub Reset()
        ' Only pins that have a state are cleared, so the GND and +5V labels of pins 18 to 26 are
        ' kept.
        For i As Integer = 1 To 17
            SetInfo(i, "")
            SetLED(i, False)
        Next
    End Sub

    Friend Overrides Sub SetLED(ByVal ptr As Integer, ByVal state As Boolean)
        If (ptr > 0) And (ptr < 18) Then
            ' The image is swapped only when the state actually changes, so repeated calls with
            ' the same state do no redrawing; a lit output shows red and a lit input shows green.
            If LEDStates(ptr - 1) <> state Then
                LEDStates(ptr - 1) = state
                If state Then
                    LEDs(ptr - 1).Image = IIf(IsOutput(ptr - 1), My.Resources.LEDRed, My.Resources.LEDGreen)
                Else
                    LEDs(ptr - 1).Image = My.Resources.LEDOff
                End If
            End If
        Else
            Console.WriteLine("Pinout: SetLED - index (" + ptr.ToString + ") out of range")
        End If
    End Sub

    Friend Overrides Function GetLED(ByVal ptr As Integer) As Boolean
        If (ptr > 0) And (ptr < 18) Then
            Return LEDStates(ptr - 1)
        Else
            Console.WriteLine("Pinout: GetLED - index (" + ptr.ToString + ") out of range")
            Return False
        End If
    End Function

    Friend Overrides Sub SetDB25()
        pbPort.Image = My.Resources.DB25
        Dim y As Integer
        For i As Integer = 13 To 25
            ' Places the second column 16 pixels lower than SetLPT does (index 13 at y = 384
            ' instead of 400) and hides pin 26.
            y = 384 - ((i - 13) * 32)
            LEDs(i).Location = New Point(160, y - 1)
            Info(i).Location = New Point(3, y)
        Next
        Label4.Text = "25"
        LEDs(25).Visible = False
        Info(25).Visible = False
        _isDB25 = True
    End Sub

    Friend Overrides Sub SetLPT()
        pbPort.Image = My.Resources.LPT
        Dim y As Integer
        For i As Integer = 13 To 25
            ' Puts the second column back at the positions Draw used and shows pin 26 again,
            ' overriding any earlier HidePin of that pin.
            y = 400 - ((i - 13) * 32)
            LEDs(i).Location = New Point(160, y - 1)
            Info(i).Location = New Point(3, y)
        Next
        Label4.Text = "26"
        LEDs(25).Visible = True
        Info(25).Visible = True
        _isDB25 = False
    End Sub

    Friend Overrides Function IsDB25() As Boolean
        Return _isDB25
    End Function

    Friend Overrides Sub SetInfo(ByVal ptr As Integer, ByVal value As String)
        ' Accepts all 26 pins, unlike SetLED and GetPinDir, which stop at 17; the tooltip is
        ' rebuilt on each call so it always ends with the newest text, and only pins with a
        ' direction show it.
        If (ptr > 0) And (ptr <= 26) Then
            Info(ptr - 1).Text = value
            If ptr < 18 Then
                ttInfo.SetToolTip(Info(ptr - 1), "[Pin " + ptr.ToString + ", " + IIf(IsOutput(ptr - 1), "Output", "Input") + "] " + value)
            Else
                ttInfo.SetToolTip(Info(ptr - 1), "[Pin " + ptr.ToString + "] " + value)
            End If
        Else
            Console.WriteLine("Pinout: SetInfo - index (" + ptr.ToString + ") out of range")
        End If
    End Sub

    Friend Overrides Function GetInfo(ByVal ptr As Integer) As String
        If (ptr > 0) And (ptr <= 26) Then
            Return Info(ptr - 1).Text
        Else
            Console.WriteLine("Pinout: GetInfo - index (" + ptr.ToString + ") out of range")
            Return ""
        End If
    End Function

    Friend Overrides Sub SetAsInputPort()
        ' Indices 1 to 8 are pins 2 to 9, hence i + 1 in the tooltip; only the direction and
        ' tooltip change, so a lit LED keeps its colour until SetLED next switches it.
        For i As Integer = 1 To 8
            IsOutput(i) = False
            ttInfo.SetToolTip(Info(i), "[Pin " + (i + 1).ToString + ", Input] " + Info(i).Text)
        Next
    End Sub

    Friend Overrides Sub SetAsOutputPort()
        For i As Integer = 1 To 8
            IsOutput(i) = True
            ttInfo.SetToolTip(Info(i), "[Pin " + (i + 1).ToString + ", Output] " + Info(i).Text)
        Next
    End Sub

    Friend Overrides Function GetPinDir(ByVal ptr As Integer) As Pinout.DigitalPort.IO
        ' Only pins 1 to 17 have a direction; any other number is logged and reported as Input.
        If (ptr > 0) And (ptr < 18) Then
            Return IIf(IsOutput(ptr - 1), DigitalPort.IO.Output, DigitalPort.IO.Input)
        Else
            Console.WriteLine("Pinout: GetPinDir - index (" + ptr.ToString + ") out of range")
            Return DigitalPort.IO.Input
        End If
    End Function

    Friend Overrides Sub SetPinColor(ByVal ptr As Integer, ByVal color As System.Drawing.Color)
        If (ptr > 0) And (ptr <= 26) Then
            Info(ptr - 1).BackColor = color
        Else
            Console.WriteLine("Pinout: SetPinColor - index (" + ptr.ToString + ") out of range")
        End If
    End Sub

    Friend Overrides Sub HidePin(ByVal ptr As Integer, ByVal hide As Boolean)
        ' Hiding affects both the LED and its text box; passing False shows them again.
        If (ptr > 0) And (ptr <= 26) Then
            LEDs(ptr - 1).Visible = Not hide
            Info(ptr - 1).Visible = Not hide
        Else
            Console.WriteLine("Pinout: HidePin - index (" + ptr.ToString + ") out of range")
        End If
    End Sub

End Class
