' Draws 19 LED-and-label slots for a digital output port and keeps their state in parallel arrays
' indexed by slot. Draw builds the slots once, from the constructor. The accessors take a 1-based
' pin from 1 to 17 and map it to a slot, skipping slots 12 and 13, which show +5V and GND. Every
' pin is marked as an output, so a lit LED is red and tooltips say Output. A pin out of range only
' logs to the console and returns a neutral value.
Option Explicit On 

Friend Class AXBBPort1
    Inherits Pinout.DigitalPort

    ''' <summary>
    ''' The arrays run in parallel over slots 0 to 18; slots 0-7 form the right-hand column and
    ''' slots 8-18 the left.
    ''' </summary>
    Protected LEDs(18) As PictureBox
    Protected LEDStates(18) As Boolean
    Protected IsOutput(18) As Boolean
    Protected Info(18) As TextBox
    Protected _isDB25 As Boolean = False

    Friend Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Draw()
    End Sub

    Private Sub Draw()
        Dim i As Integer, pin As Integer, x As Integer, y As Integer
        For i = 0 To 18
            ' pin only orders slots vertically: slots 0-7 keep their index and slots 8-18 become
            ' 25 down to 15, so slot 8 gives 25 Mod 13 = 12 and y = 400 - 384 = 16, the top of the
            ' left column.
            pin = CInt(IIf(i < 8, i, 34 - i - 1))
            ' pin#
            x = CInt(IIf(i < 12, i, i - 2) + 1)

            ' y position
            y = 400 - (pin Mod 13) * 32

            LEDStates(i) = False
            IsOutput(i) = True
            LEDs(i) = New PictureBox
            With LEDs(i)
                .Location = New System.Drawing.Point(CInt(IIf(i < 8, 260, 160)), y - CInt(1))
                ' Slots 12 and 13 are the supply pins and start with the power image; every other
                ' slot starts off.
                .Image = CType(IIf(i < 12 Or i > 13, My.Resources.LEDOff, My.Resources.LEDPower), System.Drawing.Image)
                .Size = New System.Drawing.Size(16, 16)
            End With
            Me.Controls.Add(LEDs(i))

            Info(i) = New TextBox
            With Info(i)
                .BorderStyle = System.Windows.Forms.BorderStyle.None
                .Location = New System.Drawing.Point(CInt(IIf(i < 8, 282, 3)), y)
                .Multiline = True
                .ReadOnly = True
                .Size = New System.Drawing.Size(151, 26)
                .TabStop = False
                If i = 12 Then
                    .Text = "+5V"
                    ttInfo.SetToolTip(Info(i), "[Pin 5V+]")
                ElseIf i = 13 Then
                    .Text = "GND"
                    ttInfo.SetToolTip(Info(i), "[Pin 5V0]")
                Else
                    .Text = ""
                    ' x labels slots 0-11 as O1-O12 and slots 14-18 as O13-O17, which matches the
                    ' +2 shift in the accessors.
                    ttInfo.SetToolTip(Info(i), "[Pin O" & x.ToString & ", Output]")
                End If
                .TextAlign = CType(IIf(i < 8, System.Windows.Forms.HorizontalAlignment.Left, System.Windows.Forms.HorizontalAlignment.Right), System.Windows.Forms.HorizontalAlignment)
            End With
            Me.Controls.Add(Info(i))
        Next
    End Sub

    Friend Overrides Sub Reset()
        For pin As Integer = 1 To 17
            ' Only pins 1-17 are cleared, so the +5V and GND labels set in Draw stay in place.
            SetInfo(pin, "")
            SetLED(pin, False)
        Next
    End Sub

    Friend Overrides Sub SetLED(ByVal ptr As Integer, ByVal state As Boolean)
        If ptr > 0 And ptr < 18 Then
            ' Pins 13-17 jump over the two supply slots, e.g. pin 13 lands in slot 14 and pin 17
            ' in slot 18; every accessor repeats this mapping.
            If ptr > 12 Then ptr += 2
            ' The image is swapped only when the state changes, so repeated calls with the same
            ' value do nothing.
            If LEDStates(ptr - 1) <> state Then
                LEDStates(ptr - 1) = state
                If state Then
                    LEDs(ptr - 1).Image = CType(IIf(IsOutput(ptr - 1), My.Resources.LEDRed, My.Resources.LEDGreen), System.Drawing.Image)
                Else
                    LEDs(ptr - 1).Image = My.Resources.LEDOff
                End If
            End If
        Else
            Console.WriteLine("Pinout: SetLED - index (" & ptr.ToString() & ") out of range")
        End If
    End Sub

    Friend Overrides Function GetLED(ByVal ptr As Integer) As Boolean
        If ptr > 0 And ptr < 18 Then
            If ptr > 12 Then ptr += 2
            Return LEDStates(ptr - 1)
        Else
            Console.WriteLine("Pinout: GetLED - index (" & ptr.ToString() & ") out of range")
        End If
        Return False
    End Function

    Friend Overrides Sub SetInfo(ByVal ptr As Integer, ByVal value As String)
        If ptr > 0 And ptr < 18 Then
            ' The caller's pin number is kept so the tooltip shows O13 rather than the shifted
            ' slot index.
            Dim Optr As Integer = ptr
            If ptr > 12 Then ptr += 2
            Info(ptr - 1).Text = value
            ttInfo.SetToolTip(Info(ptr - 1), "[Pin O" & Optr.ToString & ", " & CType(IIf(IsOutput(ptr - 1), "Output", "Input"), String) & "] " & value)
        Else
            Console.WriteLine("Pinout: SetInfo - index (" & ptr.ToString() & ") out of range")
        End If
    End Sub

    Friend Overrides Function GetInfo(ByVal ptr As Integer) As String
        If ptr > 0 And ptr < 18 Then
            If ptr > 12 Then ptr += 2
            Return Info(ptr - 1).Text
        Else
            Console.WriteLine("Pinout: GetInfo - index (" & ptr.ToString() & ") out of range")
        End If
        Return ""
    End Function

    Friend Overrides Function GetPinDir(ByVal ptr As Integer) As IO
        If ptr > 0 And ptr < 18 Then
            If ptr > 12 Then ptr += 2
            Return CType(IIf(IsOutput(ptr - 1) = True, IO.Output, IO.Input), IO)
        Else
            Console.WriteLine("Pinout: GetPinDir - index (" & ptr.ToString() & ") out of range")
        End If
        Return IO.Input
    End Function
End Class
