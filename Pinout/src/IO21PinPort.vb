''' <summary>
''' The M44 board's 21-pin ports 4 and 5: slots 1-12 are pins 5-16 and slots 13-21 pins 25-33.
''' The whole port is either input or output.
''' </summary>
Friend Class IO21PinPort
    Inherits DigitalPort

    ''' <summary>
    ''' Callers number slots 1 to 21, and each array below stores slot n at index n-1.
    ''' </summary>
    Private Const Slots As Integer = 21
    Private LEDs(Slots - 1) As PictureBox
    Private LEDStates(Slots - 1) As Boolean
    Private IsOutput As Boolean = False
    Private Info(Slots - 1) As TextBox
    Private ttInfo As New ToolTip

    Friend Sub New()
        MyBase.New()
        Size = New Size(432, 436)
        For i As Integer = 0 To Slots - 1
            ' Each column holds eleven rows, so indexes 0-10 go left at x 19 and 11-20 go right at
            ' x 230. Index 12 gives x 230 and y 16 + 1*36 = 52.
            Dim x As Integer = IIf(i < 11, 19, 230)
            Dim y As Integer = 16 + (i Mod 11) * 36
            LEDs(i) = New PictureBox With {.Location = New Point(x, y - 1), .Size = New Size(16, 16), .Image = My.Resources.LEDOff}
            Info(i) = New TextBox With {.BorderStyle = BorderStyle.None, .Location = New Point(x + 22, y), .Multiline = True, .ReadOnly = True,
                                        .Size = New Size(170, 30), .TabStop = False}
            Controls.Add(LEDs(i))
            Controls.Add(Info(i))
        Next
    End Sub

    ''' <summary>
    ''' Only 1 to 21 is accepted; any other index is logged to the console with the caller's name
    ''' and refused.
    ''' </summary>
    Private Function Valid(ByVal ptr As Integer, ByVal what As String) As Boolean
        If ptr > 0 And ptr <= Slots Then Return True
        Console.WriteLine("Pinout: " & what & " - index (" & ptr.ToString & ") out of range")
        Return False
    End Function

    Friend Overrides Sub Reset()
        For i As Integer = 1 To Slots
            SetInfo(i, "")
            SetLED(i, False)
        Next
    End Sub

    Friend Overrides Sub SetLED(ByVal ptr As Integer, ByVal state As Boolean)
        ' Returns early when the state is unchanged, so the image is swapped only on a real
        ' change.
        If Not Valid(ptr, "SetLED") OrElse LEDStates(ptr - 1) = state Then Exit Sub
        LEDStates(ptr - 1) = state
        ' A lit LED is red on an output port and green on an input port.
        LEDs(ptr - 1).Image = If(state, If(IsOutput, My.Resources.LEDRed, My.Resources.LEDGreen), My.Resources.LEDOff)
    End Sub

    Friend Overrides Function GetLED(ByVal ptr As Integer) As Boolean
        Return Valid(ptr, "GetLED") AndAlso LEDStates(ptr - 1)
    End Function

    Friend Overrides Sub SetInfo(ByVal ptr As Integer, ByVal value As String)
        If Not Valid(ptr, "SetInfo") Then Exit Sub
        Info(ptr - 1).Text = value
        ' The tooltip adds the port direction, so "x" on an input port reads "[Input] x".
        ttInfo.SetToolTip(Info(ptr - 1), "[" + If(IsOutput, "Output", "Input") + "] " + value)
    End Sub

    Friend Overrides Function GetInfo(ByVal ptr As Integer) As String
        Return If(Valid(ptr, "GetInfo"), Info(ptr - 1).Text, "")
    End Function

    Friend Overrides Sub SetAsInputPort()
        ' Only the flag changes here. LEDs and tooltips show the new direction from their next
        ' state change or SetInfo call.
        IsOutput = False
    End Sub

    Friend Overrides Sub SetAsOutputPort()
        IsOutput = True
    End Sub

    Friend Overrides Function GetPinDir(ByVal ptr As Integer) As DigitalPort.IO
        ' An out-of-range slot reports Input. Otherwise every slot reports the port's shared
        ' direction.
        If Not Valid(ptr, "GetPinDir") Then Return DigitalPort.IO.Input
        Return If(IsOutput, DigitalPort.IO.Output, DigitalPort.IO.Input)
    End Function

    Friend Overrides Sub SetPinColor(ByVal ptr As Integer, ByVal color As System.Drawing.Color)
        If Valid(ptr, "SetPinColor") Then Info(ptr - 1).BackColor = color
    End Sub
End Class
