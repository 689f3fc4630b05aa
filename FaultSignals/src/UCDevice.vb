''' <summary>
''' The controller board as the plug-in sees it: which LED mirrors an input pin. The LPT-port
''' boards show port 1 on LEDs 1-17 and ports 2 to 5 from LED 69, 86, 103 and 120 on.
''' </summary>
Friend Class UCDevice
    Private UC As Plugininterface.Entry

    Public Structure PinData
        Public LED As Integer
    End Structure

    Public Sub New(ByVal UC As Plugininterface.Entry)
        Me.UC = UC
    End Sub

    ''' <summary>
    ''' An invalid port or pin gives LED 0.
    ''' </summary>
    Public Function PinInfo(ByVal port As Integer, ByVal pin As Integer) As PinData
        Dim d As New PinData
        If pin < 1 Or pin > 17 Then Return d
        Select Case port
            Case 1 : d.LED = pin
            Case 2 : d.LED = pin + 68
            Case 3 : d.LED = pin + 85
            Case 4 : d.LED = pin + 102
            Case 5 : d.LED = pin + 119
        End Select
        Return d
    End Function
End Class
