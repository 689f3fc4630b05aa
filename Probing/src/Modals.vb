' Reads the controller's active modal-state string, splits it into the G-code groups that probing
' cares about, and exposes each group either as the raw code or as an enum value. The constructor
' and both Parse overloads store the string in ActiveModal and then call ParseInternal.
' ParseInternal clears every group field before refilling them, so each property reflects only the
' latest parse. The string is split on '|': its first element becomes the motion mode as it
' stands, and each later element is split into a code and its trailing parameters before being
' matched to a group. Properties returning Integer give -1 when their group was absent or not
' recognised.
Option Explicit On
Option Strict On
Imports Plugininterface
Friend Class Modals
    Private Const AS3 As Boolean = True
    Private UCP As UCCNCplugin
    Private ActiveModal As String = ""
    'Stats on modals relevant to probing
    Private _Motion As String = ""
    Private _Plane As String = ""
    Private _CRComp As String = ""
    Private _TLOffset As String = ""
    Private _Scale As String = ""
    Private _Fixture As String = ""
    Private _PathCtrl As String = ""
    Private _Rotate As String = ""
    Private _DistMode As String = ""
    Private _FeedMode As String = ""
    Private _RetMode As String = ""
    Private _TLOToolNum As Integer = 0


    Public Sub New(ByVal pluginmain As UCCNCplugin)
        UCP = pluginmain
        Parse()
    End Sub


    Public Sub Parse()
        ' Reads the modal string from a host field; the overload below lets a caller supply the
        ' string directly instead.
        ActiveModal = UCP.UC.Getfield(True, 877)
        ParseInternal()
    End Sub

    Public Sub Parse(ByVal modalstring As String)
        ActiveModal = modalstring
        ParseInternal()
    End Sub

    Public ReadOnly Property MotionMode() As String
        Get
            MotionMode = _Motion
        End Get
    End Property

    ''' <summary>
    ''' Maps the stored plane code to the plane enum; an empty or unmatched code, such as after
    ''' parsing a string with no plane group, yields -1.
    ''' </summary>
    Public ReadOnly Property Plane() As Integer
        Get
            If _Plane = "G17" Then
                Plane = eGCodePlane.XY
            ElseIf _Plane = "G18" Then
                Plane = eGCodePlane.ZX
            ElseIf _Plane = "G19" Then
                Plane = eGCodePlane.YZ
            Else
                Plane = -1
            End If
        End Get
    End Property

    Public ReadOnly Property PlaneStr() As String
        Get
            PlaneStr = _Plane
        End Get
    End Property

    Public ReadOnly Property CRComp() As Integer
        Get
            If _CRComp = "G40" Then
                CRComp = eGCodeCRCmp.OFF
            ElseIf _CRComp = "G41" Then
                CRComp = eGCodeCRCmp.LEFT
            ElseIf _CRComp = "G42" Then
                CRComp = eGCodeCRCmp.RIGHT
            Else
                CRComp = -1
            End If
        End Get
    End Property
    Public ReadOnly Property TLOffset() As Integer
        Get
            If _TLOffset = "G49" Then
                TLOffset = eGCodeTLOff.OFF
            ElseIf _TLOffset = "G43" Then
                TLOffset = eGCodeTLOff.SINGLEAXIS
            ElseIf _TLOffset = "G44" Then
                TLOffset = eGCodeTLOff.TRIGONOMETRICS
            Else
                TLOffset = -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Set only from the trailing H word of a G43 or G44 element; it is 0 when G49 is active, when
    ''' no offset group was parsed, or when the number could not be read.
    ''' </summary>
    Public ReadOnly Property TLOToolNum() As Integer
        Get
            TLOToolNum = _TLOToolNum
        End Get
    End Property

    Public ReadOnly Property Scale() As Integer
        Get
            If _Scale = "G50" Then
                Scale = eGCodeScale.OFF
            ElseIf _Scale = "G51" Then
                Scale = eGCodeScale.ON
            Else
                Scale = -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the work offset index 1 to 6 for G54 to G59, so G56 gives 3; any other stored value,
    ''' including empty, gives -1.
    ''' </summary>
    Public ReadOnly Property Fixture() As Integer
        Get
            If _Fixture = "G54" Then
                Fixture = 1
            ElseIf _Fixture = "G55" Then
                Fixture = 2
            ElseIf _Fixture = "G56" Then
                Fixture = 3
            ElseIf _Fixture = "G57" Then
                Fixture = 4
            ElseIf _Fixture = "G58" Then
                Fixture = 5
            ElseIf _Fixture = "G59" Then
                Fixture = 6
            Else
                Fixture = -1
            End If
        End Get
    End Property

    Public ReadOnly Property PathCtrl() As String
        Get
            PathCtrl = _PathCtrl
        End Get
    End Property

    Public ReadOnly Property Rotate() As Integer
        Get
            If _Rotate = "G69" Then
                Rotate = eGCodeROT.CANCEL
            ElseIf _Rotate = "G68" Then
                Rotate = eGCodeROT.ROTATE
            Else
                Rotate = -1
            End If
        End Get
    End Property


    Public ReadOnly Property DistMode() As String
        Get
            DistMode = _DistMode
        End Get
    End Property

    Public ReadOnly Property FeedMode() As Integer
        Get
            If _FeedMode = "G94" Then
                FeedMode = eGCodeFMode.MMMIN
            ElseIf _FeedMode = "G93" Then
                FeedMode = eGCodeFMode.INVTIME
            Else
                FeedMode = -1
            End If
        End Get
    End Property

    Public ReadOnly Property FeedModeStr() As String
        Get
            FeedModeStr = _FeedMode
        End Get
    End Property

    Public ReadOnly Property RetMode() As String
        Get
            RetMode = _RetMode
        End Get
    End Property

    Private Sub ParseInternal()
        Dim modestr As String = ActiveModal
        'Separate Modals
        Dim modes() As String = modestr.Split(CChar("|"))
        ' Holds one parameter slot per element, indexed like modes; slot 0 is never filled because
        ' the motion element is not split.
        Dim paras(UBound(modes)) As String

        Dim parapos As Integer
        Dim code As String
        Dim charpos As Integer
        Dim i As Integer



        'reset all status variables
        _Motion = ""
        _Plane = ""
        _CRComp = ""
        _TLOffset = ""
        _Scale = ""
        _Fixture = ""
        _PathCtrl = ""
        _Rotate = ""
        _DistMode = ""
        _FeedMode = ""
        _RetMode = ""
        _TLOToolNum = 0

        ' Element 0 is skipped here, so the motion mode keeps any trailing parameters it carries.
        For i = 1 To UBound(modes)
            parapos = 0
            ' Starts at the second character so the leading letter is not tested. The code ends at
            ' the first character that is neither a digit nor a '.', so "G43H12" splits into "G43"
            ' and "H12", and "G61.1" stays whole.
            For charpos = 2 To (modes(i).Length)
                If Not IsNumeric(Mid(modes(i), charpos, 1)) AndAlso Mid(modes(i), charpos, 1) <> "." Then parapos = charpos : Exit For
            Next
            ' When no split point is found, the element is a code only; this includes a
            ' one-character element, for which the inner loop does not run.
            If parapos = 0 Then
                paras(i) = ""
            Else
                paras(i) = Mid(modes(i), parapos)
                ' Trims modes(i) in place so the Select Case below sees only the code; for
                ' example, G43H12 becomes G43 while paras holds H12.
                modes(i) = Left(modes(i), parapos - 1)
            End If
        Next
        _Motion = modes(0)
        For i = 1 To UBound(modes)
            ' Uppercased so that lower-case codes match; if a group appears twice, the later
            ' element overwrites the earlier one.
            code = modes(i).ToUpper
            Select Case code
                Case "G17", "G18", "G19"
                    _Plane = code
                Case "G40", "G41", "G42"
                    _CRComp = code
                Case "G49", "G43", "G44"
                    _TLOffset = code
                    'Extract Tool Number
                    If _TLOffset = "G49" Then
                        _TLOToolNum = 0
                    Else
                        ' Drops the parameter's leading letter, so H12 gives 12; if the rest is
                        ' not an integer, TryParse leaves _TLOToolNum at 0.
                        Integer.TryParse(Mid(paras(i), 2), _TLOToolNum)
                    End If
                Case "G50", "G51"
                    _Scale = code
                Case "G54", "G55", "G56", "G57", "G58", "G59"
                    _Fixture = code
                Case "G61", "G61.1", "G64"
                    _PathCtrl = code
                Case "G68", "G69"
                    _Rotate = code
                    If _Rotate = "G68" Then
                        Dim rotA As Double
                        Dim rotB As Double
                        Dim rotR As Double
                        UCP.UC.GetRotate(rotA, rotB, rotR)
                        paras(i) = "A" & rotA.ToString("F6") & "B" & rotB.ToString("F6") & "R" & rotR.ToString("F6")
                    End If
                Case "G90", "G91"
                    _DistMode = code
                Case "G93", "G94"
                    _FeedMode = code
                Case "G98", "G99"
                    _RetMode = code
                Case Else
                    ' Unmatched codes are only logged and leave every group field unchanged.
                    Console.WriteLine("Invalid modal: " & code)
            End Select
        Next
    End Sub
End Class
