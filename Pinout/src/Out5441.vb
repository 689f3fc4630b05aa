''' <summary>
''' Shows a 21-pin output connector as two columns of LED pictures with read-only text boxes, built
''' by Draw from the constructor. Pins are addressed 1 to 21, and each method subtracts one to get
''' the array index. Numbers outside that range are logged to the console and either ignored or
''' answered with a default. Every pin counts as an output, so a lit LED is always red and GetPinDir
''' never reports Input.
''' </summary>
Friend Class Out5441
    Inherits Pinout.DigitalPort

    Protected LEDs(20) As PictureBox
    Protected LEDStates(20) As Boolean
    Protected Info(20) As TextBox

    Friend Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Draw the port
        Draw()
    End Sub

    Private Sub Draw()
        Dim y As Integer
        For pin As Integer = 0 To 20
            ' Rows count downward from the top, 11 per column: indices 0 to 10 fill the left
            ' column and 11 to 20 the right, so index 11 (pin 12) lands at y = 0 beside pin 1.
            y = 0 + ((pin Mod 11) * 32)       'coordinate
            LEDStates(pin) = False
            'draw the LED
            LEDs(pin) = New PictureBox()
            With LEDs(pin)
                ' The LED at x = 19 or x = 240 sits one pixel above its text box, which puts it at
                ' y = -1 in the top row.
                .Location = New Point(IIf(pin < 11, 19, 240), y - 1)
                .Image = My.Resources.LEDOff
                .Size = New System.Drawing.Size(16, 16)
            End With
            Me.Controls.Add(LEDs(pin))

            'Add the textbox
            Info(pin) = New TextBox()
            With Info(pin)
                .BorderStyle = BorderStyle.None
                .Location = New Point(IIf(pin < 11, 41, 262), y)
                .Multiline = True
                .ReadOnly = True
                .Size = New System.Drawing.Size(151, 26)
                .TabStop = False
                .Text = ""
            End With
            Me.Controls.Add(Info(pin))

        Next
    End Sub

    Friend Overrides Sub Reset()
        ' Clears the text, tooltip and LED of all 21 pins, since this connector has no fixed power
        ' labels.
        For i As Integer = 1 To 21
            SetInfo(i, "")
            SetLED(i, False)
        Next
    End Sub

    Friend Overrides Sub SetLED(ByVal ptr As Integer, ByVal state As Boolean)
        If (ptr > 0) And (ptr < 22) Then
            ' The image changes only when the state differs, so setting the same state twice does
            ' nothing.
            If LEDStates(ptr - 1) <> state Then
                LEDStates(ptr - 1) = state
                If state Then
                    LEDs(ptr - 1).Image = My.Resources.LEDRed
                Else
                    LEDs(ptr - 1).Image = My.Resources.LEDOff
                End If
            End If
        Else
            Console.WriteLine("Pinout: SetLED - index (" + ptr.ToString + ") out of range")
        End If
    End Sub

    Friend Overrides Function GetLED(ByVal ptr As Integer) As Boolean
        If (ptr > 0) And (ptr < 22) Then
            Return LEDStates(ptr - 1)
        Else
            Console.WriteLine("Pinout: GetLED - index (" + ptr.ToString + ") out of range")
            Return False
        End If
    End Function

    Friend Overrides Sub SetInfo(ByVal ptr As Integer, ByVal value As String)
        If (ptr > 0) And (ptr < 22) Then
            Info(ptr - 1).Text = value
            ' The tooltip is the text alone, with no pin number or direction prefix as on the LPT
            ' port.
            ttInfo.SetToolTip(Info(ptr - 1), value)
        Else
            Console.WriteLine("Pinout: SetInfo - index (" + ptr.ToString + ") out of range")
        End If
    End Sub

    Friend Overrides Function GetInfo(ByVal ptr As Integer) As String
        If (ptr > 0) And (ptr < 22) Then
            Return Info(ptr - 1).Text
        Else
            Console.WriteLine("Pinout: GetInfo - index (" + ptr.ToString + ") out of range")
            Return ""
        End If
    End Function

    Friend Overrides Function GetPinDir(ByVal ptr As Integer) As Pinout.DigitalPort.IO
        If (ptr > 0) And (ptr < 22) Then
            ' The direction is fixed, so even an out-of-range number gets Output after it is
            ' logged.
            Return DigitalPort.IO.Output
        Else
            Console.WriteLine("Pinout: GetPinDir - index (" + ptr.ToString + ") out of range")
            Return DigitalPort.IO.Output
        End If
    End Function

    Friend Overrides Sub SetPinColor(ByVal ptr As Integer, ByVal color As System.Drawing.Color)
        If (ptr > 0) And (ptr < 22) Then
            Info(ptr - 1).BackColor = color
        Else
            Console.WriteLine("Pinout: SetPinColor - index (" + ptr.ToString + ") out of range")
        End If
    End Sub

    Friend Overrides Sub HidePin(ByVal ptr As Integer, ByVal hide As Boolean)
        ' Hides or shows the LED and the text box together; passing False makes both visible
        ' again.
        If (ptr > 0) And (ptr < 22) Then
            LEDs(ptr - 1).Visible = Not hide
            Info(ptr - 1).Visible = Not hide
        Else
            Console.WriteLine("Pinout: HidePin - index (" + ptr.ToString + ") out of range")
        End If
    End Sub

End Class
