' Holds probe hit positions for up to two axes and shows them in the host's result fields,
' together with the derived size, center and angle. Callers record each hit with SetAxisMach or
' SetAngle, or reset with Clear, and each of these ends by calling Update, so the display follows
' the stored values. Positions are kept in machine coordinates; Update adds the offset of the
' currently displayed fixture and then formats with FD, whose decimal count is set through
' Decimals. A value that has not been set shows as an empty field.
Option Explicit On
Option Strict On
Friend Class Results
    Private Const AS3 As Boolean = True
    Private UCP As UCCNCplugin
    ''' <summary>
    ''' Standard numeric format string; Decimals reads and writes the digits after the F.
    ''' </summary>
    Private NumFormat As String = "F4"


    ''' <summary>
    ''' Axis numbers taken from the plugin when a hit is recorded; Update uses them to look up each
    ''' axis's fixture offset.
    ''' </summary>
    Private Axis1 As Integer = 0
    Private Axis2 As Integer = 0
    'Results along current axes in machine coordinates (i.e. with origin at fixture offset zero point)
    Private Pos1P As Double? = Nothing
    Private Pos1N As Double? = Nothing
    Private Size1 As Double = 0
    Private Center1 As Double = 0
    Private Angle As Double? = Nothing
    Private Pos2P As Double? = Nothing
    Private Pos2N As Double? = Nothing
    Private Size2 As Double = 0
    Private Center2 As Double = 0


    Public Sub New(ByVal pluginmain As UCCNCplugin)
        UCP = pluginmain
    End Sub


    Public Property Decimals() As Integer
        Get
            ' Reads the digits after the leading F, so F4 gives 4; setting 3 stores F3.
            Decimals = Convert.ToInt32(Mid(NumFormat, 2))
        End Get
        Set(ByVal value As Integer)
            NumFormat = "F" & value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Resets hits and axes but not Size or Center; those are recomputed and shown only when both
    ''' hits of an axis exist, so they stay blank until then.
    ''' </summary>
    Public Sub Clear()
        Axis1 = 0
        Axis2 = 0
        Pos1P = Nothing
        Pos1N = Nothing
        Angle = Nothing
        Pos2P = Nothing
        Pos2N = Nothing
        Update()
    End Sub

    ''' <summary>
    ''' Axis numbers other than 1 or 2 change nothing and skip the refresh.
    ''' </summary>
    Public Sub Clear(ByVal AxisNo As Integer)
        If AxisNo = 1 Then
            Axis1 = 0
            Pos1P = Nothing
            Pos1N = Nothing
            Update()
        ElseIf AxisNo = 2 Then
            Axis2 = 0
            Pos2P = Nothing
            Pos2N = Nothing
            Update()
        End If
    End Sub

    ''' <summary>
    ''' ProbeNo 1 stores the positive-side hit and any other value stores the negative side; an
    ''' AxisNo other than 1 or 2 stores nothing but still refreshes the display.
    ''' </summary>
    Public Sub SetAxisMach(ByVal AxisNo As Integer, ByVal ProbeNo As Integer, ByVal Coord As Double)
        If AxisNo = 1 Then
            Axis1 = UCP.pAxis1
            If ProbeNo = 1 Then
                Pos1P = Coord
            Else
                Pos1N = Coord
            End If
        ElseIf AxisNo = 2 Then
            Axis2 = UCP.pAxis2
            If ProbeNo = 1 Then
                Pos2P = Coord
            Else
                Pos2N = Coord
            End If
        End If
        Update()
    End Sub

    Public Sub SetAngle(ByVal value As Double)
        Angle = value
        Update()
    End Sub

    Public Sub Update()
        ' Records the last step reached so the catch block can report where a failure happened.
        Dim dbgStr As String = "?"
        Try
            'Axis offsetting
            Dim dispFixture As Integer = UCP.GetDisplayFixture()
            ' Display fixture 0 means no offset is applied, so machine coordinates are shown as
            ' they are.
            Dim r1off = CDbl(IIf(dispFixture = 0, 0.0, UCP.GetOffset(dispFixture, Axis1)))
            Dim r2off = CDbl(IIf(dispFixture = 0, 0.0, UCP.GetOffset(dispFixture, Axis2)))

            If (Pos1P IsNot Nothing) Then
                dbgStr = "1a"
                UCP.UC.Setfieldtext(True, FD(CDbl(Pos1P + r1off)), UCP.ResultsPos1PFld)
            Else
                dbgStr = "1b"
                UCP.UC.Setfieldtext(True, "", UCP.ResultsPos1PFld)
            End If
            If (Pos1N IsNot Nothing) Then
                dbgStr = "2a"
                UCP.UC.Setfieldtext(True, FD(CDbl(Pos1N + r1off)), UCP.ResultsPos1NFld)
            Else
                dbgStr = "2b"
                UCP.UC.Setfieldtext(True, "", UCP.ResultsPos1NFld)
            End If
            If (Pos2P IsNot Nothing) Then
                dbgStr = "3a"
                UCP.UC.Setfieldtext(True, FD(CDbl(Pos2P + r2off)), UCP.ResultsPos2PFld)
            Else
                dbgStr = "3b"
                UCP.UC.Setfieldtext(True, "", UCP.ResultsPos2PFld)
            End If
            If (Pos2N IsNot Nothing) Then
                dbgStr = "4a"
                UCP.UC.Setfieldtext(True, FD(CDbl(Pos2N + r2off)), UCP.ResultsPos2NFld)
            Else
                dbgStr = "4b"
                UCP.UC.Setfieldtext(True, "", UCP.ResultsPos2NFld)
            End If

            If (Angle IsNot Nothing) Then
                dbgStr = "5a"
                UCP.UC.Setfieldtext(True, FD(CDbl(Angle)), UCP.ResultsAngleFld)
            Else
                dbgStr = "5b"
                UCP.UC.Setfieldtext(True, "", UCP.ResultsAngleFld)
            End If

            If (Pos1P IsNot Nothing) And (Pos1N IsNot Nothing) Then
                dbgStr = "6a"
                ' Size is the positive hit minus the negative hit in machine coordinates, where
                ' the offsets cancel; the center adds the offset once. For example, hits at 30 and
                ' 10 with offset -5 give size 20 and center 10 - 5 + 10 = 15.
                Size1 = CDbl(Pos1P - Pos1N)
                Dim Halfwidth As Double = CDbl(Size1 / 2.0)
                Center1 = CDbl(Pos1N + r1off + Halfwidth)
                UCP.UC.Setfieldtext(True, FD(Size1), UCP.ResultsSize1Fld)
                UCP.UC.Setfieldtext(True, FD(Center1), UCP.ResultsCenter1Fld)
            Else
                dbgStr = "6b"
                UCP.UC.Setfieldtext(True, "", UCP.ResultsSize1Fld)
                UCP.UC.Setfieldtext(True, "", UCP.ResultsCenter1Fld)
            End If
            If (Pos2P IsNot Nothing) And (Pos2N IsNot Nothing) Then
                dbgStr = "7a"
                Size2 = CDbl(Pos2P - Pos2N)
                Dim Halfwidth As Double = CDbl(Size2 / 2.0)
                Center2 = CDbl(Pos2N + r2off + Halfwidth)
                UCP.UC.Setfieldtext(True, FD(Size2), UCP.ResultsSize2Fld)
                UCP.UC.Setfieldtext(True, FD(Center2), UCP.ResultsCenter2Fld)
            Else
                dbgStr = "7b"
                UCP.UC.Setfieldtext(True, "", UCP.ResultsSize2Fld)
                UCP.UC.Setfieldtext(True, "", UCP.ResultsCenter2Fld)
            End If

        Catch ex As Exception
            Console.WriteLine("Probe (Results.Update " & dbgStr & "): " & ex.Message)
            Console.WriteLine("Probe (Results.Update): '" & NumFormat & "'")
        End Try
    End Sub
    ''' <summary>
    ''' Uses the current NumFormat, so every result field shares one decimal count.
    ''' </summary>
    Public Function FD(ByVal value As Double) As String
        FD = value.ToString(NumFormat)
    End Function
End Class
