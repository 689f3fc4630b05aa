''' <summary>
''' Holds the plug-in's preferences in memory and moves them to and from the INI file. Load must run
''' first, because it creates MyIni; every property, Save, GetExpression and SetExpression depend on
''' that. Properties only change the in-memory fields, and nothing reaches disk until Save runs.
''' Saved expressions are the exception: SetExpression writes straight to the file. PrevList is a
''' session-only list that Load recreates empty and Save never writes.
''' </summary>
Module Settings
    Private MyIni As IniReader
    Private _MainWindowPos As System.Drawing.Point
    Private _FuncWindowPos As System.Drawing.Point
    Private _SaveLoadWindowPos As System.Drawing.Point
    Private _AlphaWindowPos As System.Drawing.Point

    Private _UltraLarge As Boolean
    Private _CapsLock As Boolean
    Private _Transparent As Boolean

    Private _Click As Boolean
    Private _ClickTone As Integer
    Private _ClickLength As Integer
    Private _KBLayout As Integer
    Private _Memory As String
    ''' <summary>
    ''' Not saved by Save, and Load replaces it with a new empty list, so its contents last only
    ''' until the next Load.
    ''' </summary>
    Friend PrevList As List(Of String)

    Public Property MainWindowPos() As System.Drawing.Point
        Get
            Return _MainWindowPos
        End Get
        Set(ByVal value As System.Drawing.Point)
            _MainWindowPos = value
        End Set
    End Property
    Public Property FuncWindowPos() As System.Drawing.Point
        Get
            Return _FuncWindowPos
        End Get
        Set(ByVal value As System.Drawing.Point)
            _FuncWindowPos = value
        End Set
    End Property
    Public Property SaveLoadWindowPos() As System.Drawing.Point
        Get
            Return _SaveLoadWindowPos
        End Get
        Set(ByVal value As System.Drawing.Point)
            _SaveLoadWindowPos = value
        End Set
    End Property
    Public Property AlphaWindowPos() As System.Drawing.Point
        Get
            Return _AlphaWindowPos
        End Get
        Set(ByVal value As System.Drawing.Point)
            _AlphaWindowPos = value
        End Set
    End Property

    Public Property Ultralarge() As Boolean
        Get
            Return _UltraLarge
        End Get
        Set(ByVal value As Boolean)
            _UltraLarge = value
        End Set
    End Property
    Public Property CapsLock() As Boolean
        Get
            Return _CapsLock
        End Get
        Set(ByVal value As Boolean)
            _CapsLock = value
        End Set
    End Property
    Public Property Transparent() As Boolean
        Get
            Return _Transparent
        End Get
        Set(ByVal value As Boolean)
            _Transparent = value
        End Set
    End Property
    Public Property Click() As Boolean
        Get
            Return _Click
        End Get
        Set(ByVal value As Boolean)
            _Click = value
        End Set
    End Property
    Public Property ClickTone() As Integer
        Get
            Return _ClickTone
        End Get
        Set(ByVal value As Integer)
            _ClickTone = value
        End Set
    End Property
    Public Property ClickLength() As Integer
        Get
            Return _ClickLength
        End Get
        Set(ByVal value As Integer)
            _ClickLength = value
        End Set
    End Property
    Public Property KBLayout() As Integer
        Get
            Return _KBLayout
        End Get
        Set(ByVal value As Integer)
            _KBLayout = value
        End Set
    End Property
    Public Property Memory() As String
        Get
            Return _Memory
        End Get
        Set(ByVal value As String)
            _Memory = value
        End Set
    End Property
    ''' <summary>
    ''' Each Point is written as "X,Y", and tone and length share the single key ClickTone as
    ''' "tone,length". Load splits these formats again, so changing one side means changing the
    ''' other.
    ''' </summary>
    Public Sub Save()
        MyIni.Write("OSK", "MainWindowPos", _MainWindowPos.X.ToString & "," & _MainWindowPos.Y.ToString)
        MyIni.Write("OSK", "FuncWindowPos", _FuncWindowPos.X.ToString & "," & _FuncWindowPos.Y.ToString)
        MyIni.Write("OSK", "SaveLoadWindowPos", _SaveLoadWindowPos.X.ToString & "," & _SaveLoadWindowPos.Y.ToString)
        MyIni.Write("OSK", "AlphaWindowPos", _AlphaWindowPos.X.ToString & "," & _AlphaWindowPos.Y.ToString)
        MyIni.Write("OSK", "CapsLock", _CapsLock)
        MyIni.Write("OSK", "UltraLarge", _UltraLarge)
        MyIni.Write("OSK", "Transparent", _Transparent)
        MyIni.Write("OSK", "Click", _Click)
        MyIni.Write("OSK", "ClickTone", _ClickTone.ToString & "," & _ClickLength.ToString)
        MyIni.Write("OSK", "KBLayout", _KBLayout)
        MyIni.Write("OSK", "Memory", _Memory)
    End Sub
    ''' <summary>
    ''' Reads back everything Save writes, from the plug-in's ini file in the Plugins folder. Values
    ''' that cannot be used fall back to ones that can.
    ''' </summary>
    Public Sub Load()
        ' The path is built from the host application's startup folder, so the file sits in the
        ' Plugins subfolder next to the executable.
        MyIni = New IniReader(System.Windows.Forms.Application.StartupPath & "\Plugins\UCCNCOSK.ini")
        _MainWindowPos = ReadPoint("MainWindowPos")
        _FuncWindowPos = ReadPoint("FuncWindowPos")
        _SaveLoadWindowPos = ReadPoint("SaveLoadWindowPos")
        _AlphaWindowPos = ReadPoint("AlphaWindowPos")
        _CapsLock = ReadBool("CapsLock")
        _UltraLarge = ReadBool("UltraLarge")
        _Transparent = ReadBool("Transparent")
        _Click = ReadBool("Click")
        ' Tone and length come from one combined key. "800,15" gives tone 800 and length 15, while
        ' "800" alone splits into one part, so both fall back to 1000 and 20.
        Dim tone() As String = MyIni.ReadString("OSK", "ClickTone", "1000,20").Split(","c)
        ' The range 37–32767 is what Console.Beep accepts for frequency, so ButtonClick cannot
        ' fail on a stored tone. A failed TryParse leaves 0, which the same line replaces with
        ' 1000.
        If tone.Length <> 2 OrElse Not Integer.TryParse(tone(0), _ClickTone) OrElse _ClickTone < 37 OrElse _ClickTone > 32767 Then _ClickTone = 1000
        ' A length below 1 ms, or one that cannot be parsed, becomes 20.
        If tone.Length <> 2 OrElse Not Integer.TryParse(tone(1), _ClickLength) OrElse _ClickLength < 1 Then _ClickLength = 20
        ' Only layouts 0, 1 and 2 are kept; anything else, including a non-number, becomes 0.
        If Not Integer.TryParse(MyIni.ReadString("OSK", "KBLayout", "0"), _KBLayout) OrElse _KBLayout < 0 OrElse _KBLayout > 2 Then _KBLayout = 0
        _Memory = MyIni.ReadString("OSK", "Memory", "")
        PrevList = New List(Of String)
    End Sub

    Private Function ReadPoint(ByVal key As String) As System.Drawing.Point
        ' A missing key gives "0,0". A malformed value such as "12,abc" or "5" gives (0,0) for
        ' both coordinates, not only the bad one.
        Dim xy() As String = MyIni.ReadString("OSK", key, "0,0").Split(","c)
        Dim x, y As Integer
        If xy.Length = 2 AndAlso Integer.TryParse(xy(0), x) AndAlso Integer.TryParse(xy(1), y) Then Return New System.Drawing.Point(x, y)
        Return New System.Drawing.Point(0, 0)
    End Function

    Private Function ReadBool(ByVal key As String) As Boolean
        Dim b As Boolean
        ' Boolean.TryParse accepts "True" or "False" in any letter case. Any other text, or a
        ' missing key, leaves b at False.
        Boolean.TryParse(MyIni.ReadString("OSK", key, "False"), b)
        Return b
    End Function

    ''' <summary>
    ''' Slot numbers start at 1, but the key suffix starts at 0, so value 1 reads key "Expression0".
    ''' A missing key returns an empty string.
    ''' </summary>
    Public Function GetExpression(ByVal value As Integer) As String
        GetExpression = MyIni.ReadString("SavedExpressions", "Expression" & (value - 1).ToString, "")
    End Function
    Public Sub SetExpression(ByVal value As Integer, ByVal newvalue As String)
        ' This writes to the file at once, unlike the settings above, which wait for Save.
        MyIni.Write("SavedExpressions", "Expression" & (value - 1).ToString, newvalue)
    End Sub
End Module
