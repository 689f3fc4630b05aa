' Draws 27 LED-and-label slots in two columns for an input-only device, and lets callers set LEDs,
' label text and label colours by a 1-based pin from 1 to 27. Draw builds the controls once from
' the constructor, and the accessors map pin n straight to slot n - 1. With no direction array,
' every pin reports Input and a lit LED is always green. A pin out of range logs to the console
' and returns False, an empty string or Input.
Option Explicit On 

Friend Class In5441
    Inherits Pinout.DigitalPort

    Protected LEDs(26) As PictureBox
    Protected LEDStates(26) As Boolean
    Protected Info(26) As TextBox

    Friend Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Draw()
    End Sub

    Private Sub Draw()
        Dim i As Integer, y As Integer
        For i = 0 To 26
            ' y position
            y = 0 + (i Mod 14) * 32

            ' Slots 0-13 fill the left column and 14-26 the right, with y = (i Mod 14) * 32, e.g.
            ' slot 13 at 416 and slot 14 back at 0.
            LEDStates(i) = False
            LEDs(i) = New PictureBox
            With LEDs(i)
                ' The LED sits one pixel above its label, so slot 0's LED gets y = -1.
                .Location = New System.Drawing.Point(CInt(IIf(i < 14, 19, 240)), y - CInt(1))
                .Image = My.Resources.LEDOff
                .Size = New System.Drawing.Size(16, 16)
            End With
            Me.Controls.Add(LEDs(i))

            Info(i) = New TextBox
            With Info(i)
                .BorderStyle = System.Windows.Forms.BorderStyle.None
                .Location = New System.Drawing.Point(CInt(IIf(i < 14, 41, 262)), y)
                .Multiline = True
                .ReadOnly = True
                .Size = New System.Drawing.Size(151, 26)
                .TabStop = False
                .Text = ""
            End With
            Me.Controls.Add(Info(i))
        Next
    End Sub

    Friend Overrides Sub Reset()
        ' Clears text and LEDs but leaves any colours set by SetPinColor.
        For pin As Integer = 1 To 27
            SetInfo(pin, "")
            SetLED(pin, False)
        Next
    End Sub

    Friend Overrides Sub SetLED(ByVal ptr As Integer, ByVal state As Boolean)
        If ptr > 0 And ptr < 28 Then
            ' Only a change of state swaps the image.
            If LEDStates(ptr - 1) <> state Then
                LEDStates(ptr - 1) = state
                If state Then
                    LEDs(ptr - 1).Image = My.Resources.LEDGreen
                Else
                    LEDs(ptr - 1).Image = My.Resources.LEDOff
                End If
            End If
        Else
            Console.WriteLine("Pinout: SetLED - index (" & ptr.ToString() & ") out of range")
        End If
    End Sub

    Friend Overrides Function GetLED(ByVal ptr As Integer) As Boolean
        If ptr > 0 And ptr < 28 Then
            Return LEDStates(ptr - 1)
        Else
            Console.WriteLine("Pinout: GetLED - index (" & ptr.ToString() & ") out of range")
        End If
        Return False
    End Function

    Friend Overrides Sub SetInfo(ByVal ptr As Integer, ByVal value As String)
        If ptr > 0 And ptr < 28 Then
            Info(ptr - 1).Text = value
			' The tooltip shows just the label text, without the pin prefix that the AXBB panels
			' add.
			ttInfo.SetToolTip(Info(ptr - 1), value)
        Else
            Console.WriteLine("Pinout: SetInfo - index (" & ptr.ToString() & ") out of range")
        End If
    End Sub

    Friend Overrides Function GetInfo(ByVal ptr As Integer) As String
        If ptr > 0 And ptr < 28 Then
            Return Info(ptr - 1).Text
        Else
            Console.WriteLine("Pinout: GetInfo - index (" & ptr.ToString() & ") out of range")
        End If
        Return ""
    End Function

    Friend Overrides Function GetPinDir(ByVal ptr As Integer) As IO
        If ptr > 0 And ptr < 28 Then
            Return IO.Input
        Else
            Console.WriteLine("Pinout: GetPinDir - index (" & ptr.ToString() & ") out of range")
        End If
        Return IO.Input
    End Function

    Friend Overrides Sub SetPinColor(ByVal ptr As Integer, ByVal color As Color)
        ' The colour goes on the label background, not the LED.
        If ptr > 0 And ptr < 28 Then
            Info(ptr - 1).BackColor = color
        Else
            Console.WriteLine("Pinout: SetPinColor - index (" & ptr.ToString() & ") out of range")
        End If
    End Sub

End Class
