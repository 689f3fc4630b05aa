' Caches machine configuration read through UC from screen fields, checkboxes and comboboxes:
' display decimals, flood and mist settings, and for each axis its enabled state, home offset,
' home sequence and slave link. The constructor runs Load, and calling Load again refreshes
' everything from the current controls. Most axis properties take 1-based axis numbers and return
' False or 0 outside their range.
Imports Plugininterface

Friend Class MachineSettings

    Const AS3 As Boolean = True
    Private UCP As UCCNCplugin
    Private UC As Entry
    Private _DisplayDecimals As Integer = 4
    Private _FloodMistEnabled As Boolean = False
    Private _FloodM7OnDelay As Double = 0
    Private _MistM8OnDelay As Double = 0
    Private _AxisEnabled(5) As Boolean
    Private _AxisHomeOffset(5) As Double
    ''' <summary>
    ''' Entries 0 to 2 (X, Y, Z) hold the slave axis number of that master, and entries 3 to 5 (A,
    ''' B, C) hold the master of that slave. Load fills both directions.
    ''' </summary>
    Private _SlaveAxis(5) As Integer '0:no slave, [X,Y,Z,A,B,C]:master
    Private _HomeSequence(5) As Integer

    Public ReadOnly Property DisplayDecimals As Integer
        Get
            Return _DisplayDecimals
        End Get
    End Property

    Public ReadOnly Property FloodMistEnabled As Boolean
        Get
            Return _FloodMistEnabled
        End Get
    End Property

    Public ReadOnly Property FloodM7OnDelay As Double
        Get
            Return _FloodM7OnDelay
        End Get
    End Property

    Public ReadOnly Property MistM8OnDelay As Double
        Get
            Return _MistM8OnDelay
        End Get
    End Property

    Default Public ReadOnly Property AxisEnabled(ptr As Integer) As Boolean
        Get
            ' A slave axis reports as not enabled even when its checkbox is set. Example: with A
            ' slaved to X, AxisEnabled(4) is False.
            Return (ptr > 0) And (ptr < 7) AndAlso (_AxisEnabled(ptr - 1)) And Not IsSlaveAxis(ptr)
        End Get
    End Property

    Public ReadOnly Property AxisHomeOffset(ptr As Integer) As Double
        Get
            If (ptr > 0) And (ptr < 7) Then Return _AxisHomeOffset(ptr - 1)
            Return 0
        End Get
    End Property

    Public ReadOnly Property SlaveAxis(ptr As Integer) As Integer
        Get
            'give back the slave axis of the given master axis
            If (ptr > 0) And (ptr < 4) Then Return _SlaveAxis(ptr - 1) Else Return 0
        End Get
    End Property

    Public ReadOnly Property MasterAxis(ptr As Integer) As Integer
        Get
            'give back the master axis of the given slave axis
            If (ptr > 3) And (ptr < 7) Then Return _SlaveAxis(ptr - 1) Else Return 0
        End Get
    End Property

    Public ReadOnly Property IsSlaveAxis(ptr As Integer) As Boolean
        Get
            'this function returns true if the given axis is a Slave axis
            Return (ptr > 3) And (ptr < 7) AndAlso (_SlaveAxis(ptr - 1) <> 0)
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other axis properties, this one takes a 0-based index from 0 to 5.
    ''' </summary>
    Public ReadOnly Property HomeSequence(ptr As Integer) As Integer
        Get
            If (ptr >= 0) And (ptr <= 5) Then Return _HomeSequence(ptr)
            Return 0
        End Get
    End Property

    Public Sub New(ucplugin As UCCNCplugin)
        UCP = ucplugin
        UC = UCP.UC
        Load()
    End Sub

    Public Sub Load()
        UCP.DebugInfo("MachineSettings.Load")
        _DisplayDecimals = UC.Getfieldint(True, 195)
        _FloodMistEnabled = UC.Getcheckboxstate(True, 70)
        _FloodM7OnDelay = UC.Getfielddouble(True, 187)
        _MistM8OnDelay = UC.Getfielddouble(True, 188)

        For q As Integer = 0 To 5
            ' Checkbox numbers step by 9 and field numbers step by 15 for each axis; for Y (q = 1)
            ' that gives checkbox 10 and field 22.
            _AxisEnabled(q) = UC.Getcheckboxstate(True, 1 + q * 9)
            _AxisHomeOffset(q) = UC.Getfielddouble(True, 7 + q * 15)
            _SlaveAxis(q) = 0 'reset slave settings, will be re-calculated below
            _HomeSequence(q) = UCP.AxisFromName(UC.Getcomboboxselection(True, 1 + 3 + q))
        Next q

        ' Runs after the reset loop above, so old links are gone. Comboboxes 1 to 3 name the slave
        ' of X, Y and Z, and a nonzero axis number also writes the back-link. Example: if Y's
        ' combobox gives axis 5, then _SlaveAxis(1) = 5 and _SlaveAxis(4) = 2.
        For q As Integer = 0 To 2
            _SlaveAxis(q) = UCP.AxisFromName(UC.Getcomboboxselection(True, 1 + q))
            If _SlaveAxis(q) <> 0 Then _SlaveAxis(_SlaveAxis(q) - 1) = q + 1
        Next q
    End Sub

End Class
