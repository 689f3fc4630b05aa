' Holds the probing parameters for one probe mode and stores them through ReadWriteSettings in the
' "Probing" section. The mode passed to the constructor picks the layout. General keeps every
' value under its own key, while any other mode packs all fifteen values into one comma-separated
' key named after the mode. In General mode, Load falls back to a default for each key. In the
' packed form, Load leaves every field untouched when the entry is missing or has the wrong count.
' Save and Load must list the fields in the same order for the packed form.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Globalization

Friend Class ProbeSettings

    Private UCP As UCCNCplugin
    Private UC As Plugininterface.Entry
    ''' <summary>
    ''' Fixed at construction; Load and Save use it to choose between per-key and packed storage.
    ''' </summary>
    Private ProbeMode As UCCNCplugin.PMode
    Private RWS As ReadWriteSettings

    Public GageHeight As Double = 0
    Public FineDistance As Double = 0
    Public Retract As Double = 0
    Public FastFeed As Double = 0
    Public FineFeed As Double = 0
    Public ZeroProbedAxis As Boolean = False
    Public ZeroOnAllOffsets As Boolean = False
    Public SingleProbeMode As Boolean = False
    Public EnableRetract As Boolean = False
    Public PauseBeforeProbe As Boolean = False
    Public ManualProbeMode As Boolean = False
    Public Axis1CountGage As Boolean = False
    Public Axis1CountDia As Boolean = False
    Public Axis2CountGage As Boolean = False
    Public Axis2CountDia As Boolean = False

    Public Sub New(ucplugin As UCCNCplugin, pmd As UCCNCplugin.PMode)

        UCP = ucplugin
        UC = UCP.UC
        ProbeMode = pmd
        RWS = New ReadWriteSettings(UCP)
        RWS.SetSection("Probing")

    End Sub

    ''' <summary>
    ''' Matches the field initializers; nothing is written until Save runs.
    ''' </summary>
    Public Sub SetDefaults()

        GageHeight = 0
        FineDistance = 0
        Retract = 0
        FastFeed = 0
        FineFeed = 0
        ZeroProbedAxis = False
        ZeroOnAllOffsets = False
        SingleProbeMode = False
        EnableRetract = False
        PauseBeforeProbe = False
        ManualProbeMode = False
        Axis1CountGage = False
        Axis1CountDia = False
        Axis2CountGage = False
        Axis2CountDia = False

    End Sub

    Public Sub Load()

        ' Each key that is missing or unparsable falls back to the default given here. These reads
        ' parse in the current culture, which matches how Write stores doubles.
        If ProbeMode = UCCNCplugin.PMode.General Then
            RWS.Read("GageHeight", GageHeight, 0)
            RWS.Read("FineDistance", FineDistance, 0)
            RWS.Read("Retract", Retract, 0)
            RWS.Read("FastFeed", FastFeed, 0)
            RWS.Read("FineFeed", FineFeed, 0)
            RWS.Read("ZeroProbedAxis", ZeroProbedAxis, False)
            RWS.Read("ZeroOnAllOffsets", ZeroOnAllOffsets, False)
            RWS.Read("SingleProbeMode", SingleProbeMode, False)
            RWS.Read("EnableRetract", EnableRetract, False)
            RWS.Read("PauseBeforeProbe", PauseBeforeProbe, False)
            RWS.Read("ManualProbeMode", ManualProbeMode, False)
            RWS.Read("Axis1CountGage", Axis1CountGage, False)
            RWS.Read("Axis1CountDia", Axis1CountDia, False)
            RWS.Read("Axis2CountGage", Axis2CountGage, False)
            RWS.Read("Axis2CountDia", Axis2CountDia, False)
        Else
            Dim tmp_left() As String = {}
            ' The key uses the enum member name, so renaming a PMode member loses the settings
            ' stored under the old name.
            Dim id As String = "Set_" & ProbeMode.ToString
            ' Runs only when the entry exists and splits into exactly 15 fields; otherwise every
            ' field keeps its current value.
            If RWS.Read(tmp_left, id, 15) Then
                Dim ptr As Integer = 0
                ' Fields are taken in the order Save writes them, GageHeight first and
                ' Axis2CountDia last. A single field that fails to parse gets its own default
                ' while the rest still load.
                RWS.TryParse(tmp_left(UCP.PostInc(ptr)), GageHeight, 0)
                RWS.TryParse(tmp_left(UCP.PostInc(ptr)), FineDistance, 0)
                RWS.TryParse(tmp_left(UCP.PostInc(ptr)), Retract, 0)
                RWS.TryParse(tmp_left(UCP.PostInc(ptr)), FastFeed, 0)
                RWS.TryParse(tmp_left(UCP.PostInc(ptr)), FineFeed, 0)
                ' The booleans are stored as "True" or "False", and Boolean.TryParse reads them
                ' without regard to case.
                RWS.TryParse(tmp_left(UCP.PostInc(ptr)), ZeroProbedAxis, False)
                RWS.TryParse(tmp_left(UCP.PostInc(ptr)), ZeroOnAllOffsets, False)
                RWS.TryParse(tmp_left(UCP.PostInc(ptr)), SingleProbeMode, False)
                RWS.TryParse(tmp_left(UCP.PostInc(ptr)), EnableRetract, False)
                RWS.TryParse(tmp_left(UCP.PostInc(ptr)), PauseBeforeProbe, False)
                RWS.TryParse(tmp_left(UCP.PostInc(ptr)), ManualProbeMode, False)
                RWS.TryParse(tmp_left(UCP.PostInc(ptr)), Axis1CountGage, False)
                RWS.TryParse(tmp_left(UCP.PostInc(ptr)), Axis1CountDia, False)
                RWS.TryParse(tmp_left(UCP.PostInc(ptr)), Axis2CountGage, False)
                RWS.TryParse(tmp_left(UCP.PostInc(ptr)), Axis2CountDia, False)
            End If
        End If

    End Sub

    Public Sub Save()

        ' Doubles stored per key go through Write(Double), which formats them in the current
        ' culture.
        If ProbeMode = UCCNCplugin.PMode.General Then
            RWS.Write("GageHeight", GageHeight)
            RWS.Write("FineDistance", FineDistance)
            RWS.Write("Retract", Retract)
            RWS.Write("FastFeed", FastFeed)
            RWS.Write("FineFeed", FineFeed)
            RWS.Write("ZeroProbedAxis", ZeroProbedAxis)
            RWS.Write("ZeroOnAllOffsets", ZeroOnAllOffsets)
            RWS.Write("SingleProbeMode", SingleProbeMode)
            RWS.Write("EnableRetract", EnableRetract)
            RWS.Write("PauseBeforeProbe", PauseBeforeProbe)
            RWS.Write("ManualProbeMode", ManualProbeMode)
            RWS.Write("Axis1CountGage", Axis1CountGage)
            RWS.Write("Axis1CountDia", Axis1CountDia)
            RWS.Write("Axis2CountGage", Axis2CountGage)
            RWS.Write("Axis2CountDia", Axis2CountDia)
        Else
            ' Example: GageHeight 1.5 and FineDistance 2 start the entry as "1.5,2,...", and the
            ' flags follow as "True" or "False".
            Dim id As String = "Set_" & ProbeMode.ToString
            ' The numbers are written with a '.' decimal, so no value adds a field. Adding a
            ' setting also means changing the count 15 in Load.
            RWS.Write(id, GageHeight.ToString(CultureInfo.InvariantCulture) & "," &
                          FineDistance.ToString(CultureInfo.InvariantCulture) & "," &
                          Retract.ToString(CultureInfo.InvariantCulture) & "," &
                          FastFeed.ToString(CultureInfo.InvariantCulture) & "," &
                          FineFeed.ToString(CultureInfo.InvariantCulture) & "," &
                          ZeroProbedAxis.ToString & "," &
                          ZeroOnAllOffsets.ToString & "," &
                          SingleProbeMode.ToString & "," &
                          EnableRetract.ToString & "," &
                          PauseBeforeProbe.ToString & "," &
                          ManualProbeMode.ToString & "," &
                          Axis1CountGage.ToString & "," &
                          Axis1CountDia.ToString & "," &
                          Axis2CountGage.ToString & "," &
                          Axis2CountDia.ToString)
        End If

    End Sub

End Class
