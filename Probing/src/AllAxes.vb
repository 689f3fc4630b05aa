' Holds one set of six axis values, X Y Z A B C, together with a move flag for each axis and a
' saved flag. The values come from the machine or work position through UCP, from SetTo, or one
' axis at a time from SetAxis, which LineSplitter uses. Public members take axis numbers 1 to 6,
' where 1 is X and 6 is C, and map them onto the 0-based arrays. When this class changes the saved
' flag, ShowLED mirrors it on the LED whose number is held in LED. Invalidate, which the
' constructor also runs, clears the saved flag and marks every axis to move without touching the
' values.
Option Explicit On
Option Strict On
Option Infer Off

Friend Class AllAxes

    Private UCP As UCCNCplugin

    Private _coords(5) As Double
    ''' <summary>
    ''' True means the axis takes part in a move; ToString(True) prints only these axes.
    ''' </summary>
    Private _move(5) As Boolean
    Private _plane As Integer = -1
    Private _saved As Boolean = False
    ''' <summary>
    ''' -1 means no LED is tied to this set; ShowLED does nothing until a value above 0 is assigned.
    ''' </summary>
    Private _led As Integer = -1

    Public Sub New(pluginmain As UCCNCplugin)
        UCP = pluginmain
        Invalidate()
    End Sub

    Public ReadOnly Property X As Double
        Get
            Return _coords(0)
        End Get
    End Property

    Public ReadOnly Property Y As Double
        Get
            Return _coords(1)
        End Get
    End Property

    Public ReadOnly Property Z As Double
        Get
            Return _coords(2)
        End Get
    End Property

    Public ReadOnly Property A As Double
        Get
            Return _coords(3)
        End Get
    End Property

    Public ReadOnly Property B As Double
        Get
            Return _coords(4)
        End Get
    End Property

    Public ReadOnly Property C As Double
        Get
            Return _coords(5)
        End Get
    End Property

    Public Property Plane As Integer
        Get
            Return _plane
        End Get
        Set(value As Integer)
            _plane = value
        End Set
    End Property

    Public Property IsSaved As Boolean
        Get
            Return _saved
        End Get
        Set(value As Boolean)
            _saved = value
            ShowLED()
        End Set
    End Property

    Public Property LED As Integer
        Get
            Return _led
        End Get
        Set(value As Integer)
            _led = value
            ShowLED()
        End Set
    End Property

    ''' <summary>
    ''' The setter acts only on a change. Switching an axis on marks the set unsaved; switching it
    ''' off sets that axis value to 0 instead. Example: Move(3) = False on a moving Z sets Z to 0
    ''' and leaves the saved flag as it was. An axis number outside 1 to 6 throws.
    ''' </summary>
    Public Property Move(ptr As Integer) As Boolean
        Get
            Return _move(ptr - 1)
        End Get
        Set(value As Boolean)
            If _move(ptr - 1) <> value Then
                _move(ptr - 1) = value
                If value = True Then _saved = False Else _coords(ptr - 1) = 0
                ShowLED()
            End If
        End Set
    End Property

    Default Public ReadOnly Property Coord(ptr As Integer) As Double
        Get
            Return _coords(ptr - 1)
        End Get
    End Property

    ''' <summary>
    ''' GetMachCoord here and GetWorkCoord below take the same 1-based axis numbers, and both
    ''' methods leave the move flags as they are.
    ''' </summary>
    Public Sub SaveCurrentMach()
        _coords(0) = UCP.GetMachCoord(1)
        _coords(1) = UCP.GetMachCoord(2)
        _coords(2) = UCP.GetMachCoord(3)
        _coords(3) = UCP.GetMachCoord(4)
        _coords(4) = UCP.GetMachCoord(5)
        _coords(5) = UCP.GetMachCoord(6)
        _saved = True : ShowLED()
    End Sub

    Public Sub SaveCurrentWork()
        _coords(0) = UCP.GetWorkCoord(1)
        _coords(1) = UCP.GetWorkCoord(2)
        _coords(2) = UCP.GetWorkCoord(3)
        _coords(3) = UCP.GetWorkCoord(4)
        _coords(4) = UCP.GetWorkCoord(5)
        _coords(5) = UCP.GetWorkCoord(6)
        _saved = True : ShowLED()
    End Sub

    Public Sub SetTo(x As Double, y As Double, z As Double, a As Double, b As Double, c As Double)
        _coords(0) = x
        _coords(1) = y
        _coords(2) = z
        _coords(3) = a
        _coords(4) = b
        _coords(5) = c
        _saved = True : ShowLED()
    End Sub

    ''' <summary>
    ''' Unlike SetTo, this leaves the saved flag and the LED alone, so a caller that fills axes one
    ''' by one must mark the set saved itself.
    ''' </summary>
    Public Sub SetAxis(Ptr As Integer, coord As Double, Move As Boolean)
        _coords(Ptr - 1) = coord
        _move(Ptr - 1) = Move
    End Sub

    Public Sub Invalidate()
        _saved = False
        For q As Integer = 0 To 5 : _move(q) = True : Next q
        ShowLED()
    End Sub

    Private Sub ShowLED()
        If _led > 0 Then UCP.UC.SetLED(_saved, _led)
    End Sub

    ''' <summary>
    ''' Each axis is printed with six decimals in the current culture, so the decimal mark may be a
    ''' comma.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "X" & _coords(0).ToString("F6") & ", Y" & _coords(1).ToString("F6") & ", Z" & _coords(2).ToString("F6") & ", A" & _coords(3).ToString("F6") & ", B" & _coords(4).ToString("F6") & ", C" & _coords(5).ToString("F6")
    End Function

    Public Overloads Function ToString(ShowMovesOnly As Boolean) As String

        Dim sMoves As String = ""

        If ShowMovesOnly Then
            If _move(0) Then sMoves = sMoves & ", X" & _coords(0).ToString("F6")
            If _move(1) Then sMoves = sMoves & ", Y" & _coords(1).ToString("F6")
            If _move(2) Then sMoves = sMoves & ", Z" & _coords(2).ToString("F6")
            If _move(3) Then sMoves = sMoves & ", A" & _coords(3).ToString("F6")
            If _move(4) Then sMoves = sMoves & ", B" & _coords(4).ToString("F6")
            If _move(5) Then sMoves = sMoves & ", C" & _coords(5).ToString("F6")
            ' Drops the leading ", ". Example: with only X and Z moving, the result is "X1.000000,
            ' Z2.000000"; with no moving axis, it is an empty string.
            If sMoves <> "" Then sMoves = Mid(sMoves, 3)
            Return sMoves
        Else
            Return "X" & _coords(0).ToString("F6") & ", Y" & _coords(1).ToString("F6") & ", Z" & _coords(2).ToString("F6") & ", A" & _coords(3).ToString("F6") & ", B" & _coords(4).ToString("F6") & ", C" & _coords(5).ToString("F6")
        End If

    End Function

End Class
