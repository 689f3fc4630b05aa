' Draws six LED-and-label slots for a digital input port, built once by Draw from the constructor.
' Pins 1 to 6 map directly to slots 0 to 5, with no skipped entries. Every slot is marked as an
' input, so a lit LED shows green and tooltips read Input. A pin out of range logs to the console
' and returns a neutral value.
Option Explicit On 

Friend Class AXBBPort2
    Inherits Pinout.DigitalPort

    Protected LEDs(5) As PictureBox
    Protected LEDStates(5) As Boolean
    Protected IsOutput(5) As Boolean
    Protected Info(5) As TextBox

    Friend Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Draw()
    End Sub

    Private Sub Draw()
        Dim i As Integer, pin As Integer, y As Integer
        For i = 0 To 5
            ' pin#
            pin = i + CInt(4)

            ' y position
            y = 400 - (pin Mod 13) * 32

            ' Slot i is placed as pin i + 4, so y = 400 - pin * 32 runs from 272 for slot 0 up to
            ' 112 for slot 5, stacking the slots upward.
            LEDStates(i) = False
            ' Nothing here changes IsOutput, so GetPinDir reports Input and SetLED picks the green
            ' image for every pin.
            IsOutput(i) = False
            LEDs(i) = New PictureBox
            With LEDs(i)
                ' With i only 0 to 5, the i < 8 and i < 12 tests always take their first branch,
                ' so every slot sits in the right-hand column with an off LED and left-aligned
                ' text.
                .Location = New System.Drawing.Point(CInt(IIf(i < 8, 260, 160)), y - CInt(1))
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
                .Text = ""
                ' Tooltips are numbered I1 to I6 from the 1-based pin, the same label SetInfo
                ' rebuilds.
                ttInfo.SetToolTip(Info(i), "[Pin I" & CStr(i + 1).ToString() & ", Input]")
                .TextAlign = CType(IIf(i < 8, System.Windows.Forms.HorizontalAlignment.Left, System.Windows.Forms.HorizontalAlignment.Right), System.Windows.Forms.HorizontalAlignment)
            End With
            Me.Controls.Add(Info(i))
        Next
    End Sub

    Friend Overrides Sub Reset()
        For pin As Integer = 1 To 6
            SetInfo(pin, "")
            SetLED(pin, False)
        Next
    End Sub

    Friend Overrides Sub SetLED(ByVal ptr As Integer, ByVal state As Boolean)
        If ptr > 0 And ptr < 7 Then
            ' The image is replaced only when the state actually changes.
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
        If ptr > 0 And ptr < 7 Then
            Return LEDStates(ptr - 1)
        Else
            Console.WriteLine("Pinout: GetLED - index (" & ptr.ToString() & ") out of range")
        End If
        Return False
    End Function

    Friend Overrides Sub SetInfo(ByVal ptr As Integer, ByVal value As String)
        If ptr > 0 And ptr < 7 Then
            Info(ptr - 1).Text = value
            ttInfo.SetToolTip(Info(ptr - 1), "[Pin I" & ptr.ToString() & ", " & CType(IIf(IsOutput(ptr - 1), "Output", "Input"), String) & "] " & value)
        Else
            Console.WriteLine("Pinout: SetInfo - index (" & ptr.ToString() & ") out of range")
        End If
    End Sub

    Friend Overrides Function GetInfo(ByVal ptr As Integer) As String
        If ptr > 0 And ptr < 7 Then
            Return Info(ptr - 1).Text
        Else
            Console.WriteLine("Pinout: GetInfo - index (" & ptr.ToString() & ") out of range")
        End If
        Return ""
    End Function

    Friend Overrides Function GetPinDir(ByVal ptr As Integer) As IO
        If ptr > 0 And ptr < 7 Then
            Return CType(IIf(IsOutput(ptr - 1) = True, IO.Output, IO.Input), IO)
        Else
            Console.WriteLine("Pinout: GetPinDir - index (" & ptr.ToString() & ") out of range")
        End If
        Return IO.Input
    End Function
End Class
