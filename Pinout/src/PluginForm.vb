' Shows which of the host's functions sit on each I/O pin of the connected motion controller, and
' mirrors the live pin states as LEDs. On load, SetDeviceType turns the device string into a port
' count, a display type and an analog tab index. LoadFnMonitor then builds the LED grid on tab 0
' from Pinout.ini, and BuildForm adds one tab per port control. LoadSettings reads the profile,
' either the live one or a foreign file through ReadKey, and ProcessPinInfo appends each
' function's name to its pin, collecting problems as it goes. UpdateControls is the refresh entry
' point for outside callers. PluginMain.FormIsReady is cleared whenever tabs are torn down or
' rebuilt, and is set again only while the live profile is shown.
Imports System.Threading

Partial Friend Class PluginForm
    ''' <summary>
    ''' Host interface, used for LED states, numeric fields, profile keys and jog control; it is
    ''' taken from the plugin in the constructor before any control exists.
    ''' </summary>
    Private UC As Plugininterface.Entry
    Private PluginMain As UCCNCplugin


    ''' <summary>
    ''' The first FormClosing is always cancelled and repeated by Closeform once the plugin loop has
    ''' stopped; only when this flag is true does the close go through and the window position get
    ''' saved.
    ''' </summary>
    Private MustClose As Boolean = False
    ''' <summary>
    ''' Compared against exact variant strings such as "UC300ETH_UB1" or "UC300_M44" in
    ''' SetDeviceType, BuildType0 and Reload, so it must keep the variant suffix.
    ''' </summary>
    Private Device As String = ""        ' Core + variant
    Private Core As String = ""          ' Device core
    Private isDemo As Boolean = False    ' Is demo mode active?
    Private DevicePorts As Integer = 0   ' Number of LPT ports on the device
    ''' <summary>
    ''' Tab index of the analog page, counted with the function monitor as tab 0. For example, five
    ''' port tabs put it at 6. UpdateTypeN also uses it as a Case value.
    ''' </summary>
    Private AnalogPage As Integer = -1   ' Analog page number in the form, -1 = no analog page
    ''' <summary>
    ''' SetDeviceType also assigns 3 for AXBB and -1 for the ISOBOB variants; -1 matches no Case
    ''' anywhere, so no port tabs are built or updated.
    ''' </summary>
    Private DisplayType As Integer = 0   ' Display styles: 0 = normal, 1 = 5441, 2 = M44 
    ''' <summary>
    ''' Index into Ports whose IsDB25 state decides which way the connector button switches every
    ''' port; BuildType0 sets 3 for UB1 and BuildType3 sets 2.
    ''' </summary>
    Private DB25CheckPort As Integer = 0 ' LPT port to check for DB25 in the form, default: port 1

    ''' <summary>
    ''' Reader over the plugin's own settings file, which holds the window position and the four
    ''' function-monitor column strings; IniFileName names the same file and is used only for the
    ''' existence check on load.
    ''' </summary>
    Private Ini As New IniReader(Application.StartupPath + "\Plugins\Pinout.ini")
    Private IniFileName As String = Application.StartupPath + "\Plugins\Pinout.ini"
    ''' <summary>
    ''' When true, ReadKey reads from ForeignProfile instead of the host, FormIsReady stays false so
    ''' live updates stop, and the function monitor and small view are unavailable.
    ''' </summary>
    Private IsForeign As Boolean = False
    Private ForeignProfile As IniReader
    Private ForeignProfileName As String

    ''' <summary>
    ''' Five slots. A port's slot index is its tab index minus 1, so Ports(0) is on tab 1. The 5441
    ''' layout uses slots 0–1 for its two input halves and 2–3 for its two output halves.
    ''' </summary>
    Private Ports(4) As DigitalPort
    Private Analog As AnalogPort
    ''' <summary>
    ''' Raw "Column1".."Column4" strings from Pinout.ini, one per function-monitor column.
    ''' </summary>
    Private ColStr(3) As String
    ''' <summary>
    ''' Function-monitor grid, 4 columns by 20 rows, indexed (column, row); a row whose FnLEDNum is
    ''' 0 has no LED and is skipped when updating.
    ''' </summary>
    Private FnLED(3, 19) As PictureBox
    Private FnLEDNum(3, 19) As Integer
    ''' <summary>
    ''' 1 = output (red when lit), 2 = input (green), 3 = any other state (orange), as parsed from
    ''' the O/I/F letters.
    ''' </summary>
    Private FnLEDType(3, 19) As Integer
    ''' <summary>
    ''' True for the N-prefixed entries; the host LED state is XORed with it, so the monitor lights
    ''' while the host LED is off.
    ''' </summary>
    Private FnLEDNeg(3, 19) As Boolean
    ''' <summary>
    ''' State last drawn for each LED, so that UpdateFnMonitor swaps an image only when the state
    ''' changes.
    ''' </summary>
    Private FnLEDState(3, 19) As Boolean

    ''' <summary>
    ''' Problem texts are kept apart so that resetting the function monitor clears only its own
    ''' messages; each entry ends with CR LF.
    ''' </summary>
    Private FnProblems As String = ""
    Private Problems As String = ""

    Private svForm As SmallViewForm
    ''' <summary>
    ''' While true, UpdateControls refreshes the small view instead of this form's tabs; it is set
    ''' only after the small view reports Ready and cleared by its close callback.
    ''' </summary>
    Private UpdateSmallView As Boolean = False

    ''' <summary>
    ''' Copies the host interface out of the plugin first, so UC is set before the designer code or
    ''' any event handler can use it.
    ''' </summary>
    Public Sub New(ByVal CallerPluginMain As UCCNCplugin)
        UC = CallerPluginMain.UC    ' Set the external object
        PluginMain = CallerPluginMain
        InitializeComponent()              ' This call is required by the Windows Form Designer.
    End Sub

    Private Sub PluginForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' On first use, writes the default function-monitor columns so that LoadFnMonitor below
        ' has something to parse.
        If Not System.IO.File.Exists(IniFileName) Then ResetFnMonitor()

        ' The saved position is an "x,y" string; the default is the current location, so a missing
        ' key leaves the form where it is.
        Dim WinPos() As String = Ini.ReadString("Pinout", "WindowPos", Me.Location.X.ToString & "," & Me.Location.Y.ToString).Split(",")
        Dim FormPos As New Point(Convert.ToInt32(WinPos(0)), Convert.ToInt32(WinPos(1)))
        ' The position is applied only if its top-left corner lies in the primary screen's working
        ' area, so a position saved on a display that is no longer there is ignored.
        If System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Contains(FormPos) Then Me.Location = FormPos
        ' Minimum and maximum are both pinned to the designed size, so the user cannot resize the
        ' form.
        MinimumSize = Size
        MaximumSize = Size
        ' Order matters: problems are cleared before SetDeviceType can add any; SetDeviceType
        ' fills DevicePorts, DisplayType and AnalogPage, which BuildForm needs; BuildForm creates
        ' Ports, which LoadSettings writes into.
        ResetFnProblems()
        ResetProblems()
        SetDeviceType()
        LoadFnMonitor()
        BuildForm()
        LoadSettings()
        ' Only now may the plugin loop touch the controls; with a foreign profile the flag stays
        ' false.
        PluginMain.FormIsReady = Not IsForeign
        PluginMain.LoopStop = False
    End Sub

    ''' <summary>
    ''' A close that has not yet been cleared is cancelled, and Closeform runs on a worker thread so
    ''' that the UI thread is not held while it waits for the plugin loop.
    ''' </summary>
    Private Sub PluginForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not MustClose Then
            e.Cancel = True
            Dim CloseThread As Threading.Thread = New Threading.Thread(AddressOf Closeform)
            ' The worker gets the UI thread's culture so that number and text formatting on it
            ' match the form.
            CloseThread.CurrentCulture = Thread.CurrentThread.CurrentCulture
            CloseThread.Start()
        Else
            ' The position is written only on the real close, and only while it is on the primary
            ' working area, matching the check used when loading.
            If Screen.PrimaryScreen.WorkingArea.Contains(Me.Location) Then _
            Ini.Write("Pinout", "WindowPos", Me.Location.X.ToString & "," & Me.Location.Y.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Stops the plugin loop and revokes FormIsReady, then polls LoopWorking every 10 ms until the
    ''' loop reports it has finished. It then sets MustClose and closes again. When a window handle
    ''' exists, BeginInvoke marshals that close to the UI thread; otherwise Close is called
    ''' directly.
    ''' </summary>
    Public Sub Closeform()
        PluginMain.LoopStop = True
        PluginMain.FormIsReady = False
        While PluginMain.LoopWorking                        ' Wait until the loop stops
            System.Threading.Thread.Sleep(10)
        End While
        MustClose = True
        If Me.IsHandleCreated Then Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close)) Else Me.Close()
    End Sub

    '''
    ''' Activating the form
    '''
    Private Sub PluginForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        UC.Disablejog(True) 'Jog is disabled during the form is open
    End Sub

    '''
    ''' Deactivating the form
    '''
    Private Sub PluginForm_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        UC.Disablejog(False) 'When the form is inactive we enable the jog to allow to use UCCNC
    End Sub

    '''
    ''' Close button
    '''
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Readiness is cleared before Close so the loop stops updating at once; FormClosing still
        ' cancels this close and finishes it through Closeform.
        PluginMain.FormIsReady = False
        Me.Close()
    End Sub

    '''
    ''' Toggle LPT <-> DB25
    '''
    Private Sub btnConnector_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnector.Click
        ' The single port at DB25CheckPort decides the direction for all ports, so ports in a
        ' mixed state all end up on the same connector view.
        If Ports(DB25CheckPort).IsDB25 Then
            For i As Integer = 0 To DevicePorts - 1
                Ports(i).SetLPT()
            Next
        Else
            For i As Integer = 0 To DevicePorts - 1
                Ports(i).SetDB25()
            Next
        End If
        ' Focus goes back to the tab control after each button, so the button does not keep it.
        tcPorts.Focus()
    End Sub

    '''
    ''' Reload settings button
    '''
    Friend Sub btnReload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReload.Click
        ' Clears only the profile problems; function-monitor problems are kept because the monitor
        ' is not rebuilt here.
        ResetProblems()
        Reload()
        tcPorts.Focus()
    End Sub

    '''
    ''' Reset function monitor button
    '''
    Private Sub btnResetFnM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResetFnM.Click
        ' Rebuilds the function monitor from the defaults. ResetFnMonitor overwrites all four
        ' columns in Pinout.ini, the old LEDs and labels are removed from tab 0, and LoadFnMonitor
        ' parses the fresh columns. Readiness is revoked meanwhile so that UpdateFnMonitor cannot
        ' touch a half-built grid.
        PluginMain.FormIsReady = False
        ResetFnProblems()
        ResetFnMonitor()
        tpIOFn.Controls.Clear()
        LoadFnMonitor()
        PluginMain.FormIsReady = Not IsForeign
        tcPorts.Focus()
    End Sub

    '''
    ''' Load foreign profile button
    '''
    Private Sub btnForeign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnForeign.Click
        ' Reads the device type stored under [Statistics] UCdevicetype in the chosen profile and
        ' passes it to the device selector. An empty or "Demo_" value cancels the load and
        ' restores the previous readiness.
        PluginMain.FormIsReady = False
        If ofdForeignProfile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim ForeignIni As New IniReader(ofdForeignProfile.FileName)
            Dim DevStr As String = ForeignIni.ReadString("Statistics", "UCdevicetype")
            Dim frmSelectDevice As New SelectDevice
            frmSelectDevice.GetSelected(DevStr)
            If DevStr = "" Or DevStr = "Demo_" Then
                PluginMain.FormIsReady = Not IsForeign
                Return
            End If

            ResetFnProblems()
            ResetProblems()
            IsForeign = True
            ForeignProfile = ForeignIni
            ForeignProfileName = ofdForeignProfile.FileName
            ' Tears the old layout down from the highest tab index down, so indices still to be
            ' removed stay valid. Tab 0 is kept. For example, UC300_5LPT removes tab 6 (analog)
            ' and then tabs 5..1. The 5441 always has four port tabs, whatever DevicePorts says.
            If AnalogPage > 0 Then tcPorts.TabPages.Remove(tcPorts.TabPages(AnalogPage))
            Select Case DisplayType
                Case 0, 2, 3
                    For i As Integer = DevicePorts To 1 Step -1
                        tcPorts.TabPages.Remove(tcPorts.TabPages(i))
                    Next
                Case 1
                    For i As Integer = 4 To 1 Step -1
                        tcPorts.TabPages.Remove(tcPorts.TabPages(i))
                    Next
            End Select
            ' IsForeign is already true here, so SetDeviceType titles the form as a foreign
            ' profile and disables the monitor reset and small view; FormIsReady stays false from
            ' the start of this handler.
            SetDeviceType(DevStr)
            tpIOFn.Controls.Clear()
            LoadFnMonitor()
            BuildForm()
            LoadSettings()
        Else
            PluginMain.FormIsReady = Not IsForeign
        End If
        tcPorts.Focus()
    End Sub

    '''
    ''' Load UCCNC profile
    '''
    Private Sub btnUCCNC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUCCNC.Click
        ' Switches back to the live profile with the same teardown as a foreign load. The
        ' parameterless SetDeviceType reads the device string from the host again, and readiness
        ' returns once the rebuild is complete.
        PluginMain.FormIsReady = False
        ResetFnProblems()
        ResetProblems()
        IsForeign = False
        ForeignProfileName = ""
        If AnalogPage > 0 Then tcPorts.TabPages.Remove(tcPorts.TabPages(AnalogPage))
        Select Case DisplayType
            Case 0, 2, 3
                For i As Integer = DevicePorts To 1 Step -1
                    tcPorts.TabPages.Remove(tcPorts.TabPages(i))
                Next
            Case 1
                For i As Integer = 4 To 1 Step -1
                    tcPorts.TabPages.Remove(tcPorts.TabPages(i))
                Next
        End Select
        SetDeviceType()
        tpIOFn.Controls.Clear()
        LoadFnMonitor()
        BuildForm()
        LoadSettings()
        PluginMain.FormIsReady = Not IsForeign
        tcPorts.Focus()
    End Sub

    '''
    ''' Show problem messages
    '''
    Private Sub btnProblems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProblems.Click
        Dim frmShowProblems As New ShowProblems
        frmShowProblems.ShowMessages(FnProblems, Problems)
    End Sub

    '''
    ''' Show small view
    '''
    Private Sub btnSmallView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSmallView.Click
        ' Builds the small view's LED list. LEDno is the host LED number and -1 marks an orange
        ' blank separator. Green marks inputs and red outputs, and the text is the pin label. The
        ' LED numbers match those UpdateTypeN reads for the same pins.
        svForm = New SmallViewForm(PluginMain)
        svForm.Callback = New SmallViewForm.CloseCallback(AddressOf SmallViewCloseCallback)
        Dim newLEDs As List(Of SmallViewForm.newLED) = New List(Of SmallViewForm.newLED)
        Dim newColor As SmallViewForm.LEDcolor
        Dim ShiftPage As Boolean = False
        Dim Shift As Integer
        Dim Pin As Integer
        Select Case DisplayType
            Case 0  'UC100, UC300, UC330
                For p As Integer = 1 To DevicePorts
                    Select Case p
                        ' LED number = Shift + pin, using the same offsets as UpdateType0; for
                        ' example, port 2 pin 3 gives 68 + 3 = 71.
                        Case 1 : Shift = 0
                        Case 2 : Shift = 2 * 34
                        Case 3 : Shift = 85
                        Case 4 : Shift = 102
                        Case 5 : Shift = 119
                    End Select
                    ' A separator goes before every port except the first.
                    If ShiftPage Then newLEDs.Add(New SmallViewForm.newLED With {.LEDno = -1, .LEDcolor = SmallViewForm.LEDcolor.Orange, .Text = ""})
                    For n As Integer = 1 To 17
                        newColor = IIf(Ports(p - 1).GetPinDir(n) = DigitalPort.IO.Input, SmallViewForm.LEDcolor.Green, SmallViewForm.LEDcolor.Red)
                        newLEDs.Add(New SmallViewForm.newLED With {.LEDno = Shift + n, .LEDcolor = newColor, .Text = n.ToString, .TTip = GetToolTip(p, n)})
                    Next
                    ShiftPage = True
                Next

            ' 5441: Pin counts on across the input halves. LEDs 1..17 and 69..78 are pins 1..27 on
            ' Ports(0), and LEDs 79..105 are pins 28..54, shown as Ports(1) pin Pin-27; for
            ' example, LED 79 is pin 28 and Ports(1) pin 1. Tooltips use GetInfo alone because
            ' each block has a single direction.
            Case 1  '5441
                newColor = SmallViewForm.LEDcolor.Green
                Pin = 1
                For n As Integer = 1 To 17
                    newLEDs.Add(New SmallViewForm.newLED With {.LEDno = n, .LEDcolor = newColor, .Text = Pin.ToString, .TTip = Ports(0).GetInfo(Pin)})
                    Pin += 1
                Next
                For n As Integer = 69 To 78
                    newLEDs.Add(New SmallViewForm.newLED With {.LEDno = n, .LEDcolor = newColor, .Text = Pin.ToString, .TTip = Ports(0).GetInfo(Pin)})
                    Pin += 1
                Next
                For n As Integer = 79 To 105
                    newLEDs.Add(New SmallViewForm.newLED With {.LEDno = n, .LEDcolor = newColor, .Text = Pin.ToString, .TTip = Ports(1).GetInfo(Pin - 27)})
                    Pin += 1
                Next
                newLEDs.Add(New SmallViewForm.newLED With {.LEDno = -1, .LEDcolor = SmallViewForm.LEDcolor.Orange, .Text = ""})
                ' Outputs restart at pin 1. LEDs 106..126 are Ports(2) pins 1..21. The remaining
                ' LEDs, 127..136, 221..228 and 234..235, are pins 22..41, that is Ports(3) pins
                ' 1..20; for example, LED 221 is pin 32 and Ports(3) pin 11.
                newColor = SmallViewForm.LEDcolor.Red
                Pin = 1
                For n As Integer = 106 To 126
                    newLEDs.Add(New SmallViewForm.newLED With {.LEDno = n, .LEDcolor = newColor, .Text = Pin.ToString, .TTip = Ports(2).GetInfo(Pin)})
                    Pin += 1
                Next
                For n As Integer = 127 To 136
                    newLEDs.Add(New SmallViewForm.newLED With {.LEDno = n, .LEDcolor = newColor, .Text = Pin.ToString, .TTip = Ports(3).GetInfo(Pin - 21)})
                    Pin += 1
                Next
                For n As Integer = 221 To 228
                    newLEDs.Add(New SmallViewForm.newLED With {.LEDno = n, .LEDcolor = newColor, .Text = Pin.ToString, .TTip = Ports(3).GetInfo(Pin - 21)})
                    Pin += 1
                Next
                For n As Integer = 234 To 235
                    newLEDs.Add(New SmallViewForm.newLED With {.LEDno = n, .LEDcolor = newColor, .Text = Pin.ToString, .TTip = Ports(3).GetInfo(Pin - 21)})
                    Pin += 1
                Next

            ' M44: the three LPT-style ports are laid out as in type 0, with a separator after
            ' each. The Case 4 and 5 shifts are never reached because p stops at 3.
            Case 2  'M44
                For p As Integer = 1 To 3
                    Select Case p
                        Case 1 : Shift = 0
                        Case 2 : Shift = 2 * 34
                        Case 3 : Shift = 85
                        Case 4 : Shift = 102
                        Case 5 : Shift = 119
                    End Select
                    For n As Integer = 1 To 17
                        newColor = IIf(Ports(p - 1).GetPinDir(n) = DigitalPort.IO.Input, SmallViewForm.LEDcolor.Green, SmallViewForm.LEDcolor.Red)
                        newLEDs.Add(New SmallViewForm.newLED With {.LEDno = Shift + n, .LEDcolor = newColor, .Text = n.ToString, .TTip = GetToolTip(p, n)})
                    Next
                    newLEDs.Add(New SmallViewForm.newLED With {.LEDno = -1, .LEDcolor = SmallViewForm.LEDcolor.Orange, .Text = ""})
                Next
                newColor = SmallViewForm.LEDcolor.Green
                ' Input port LEDs 103..123 feed control indices 1..21 (n-102). Their labels run
                ' 5..16 and then jump to 25..33, the same hole that SetM44Pins and ProcessPinInfo
                ' use.
                Pin = 5
                For n As Integer = 103 To 123
                    newLEDs.Add(New SmallViewForm.newLED With {.LEDno = n, .LEDcolor = newColor, .Text = Pin.ToString, .TTip = Ports(3).GetInfo(n - 103 + 1)})
                    If Pin = 16 Then Pin = 25 Else Pin += 1
                Next
                newLEDs.Add(New SmallViewForm.newLED With {.LEDno = -1, .LEDcolor = SmallViewForm.LEDcolor.Orange, .Text = ""})
                newColor = SmallViewForm.LEDcolor.Red
                ' Output port: LEDs 124..136 carry labels 5..16 and then 25, which is control
                ' indices 1..13. The jump leaves Pin at 26, so LEDs 221..228 continue with labels
                ' 26..33 on control indices 14..21.
                Pin = 5
                For n As Integer = 124 To 136
                    newLEDs.Add(New SmallViewForm.newLED With {.LEDno = n, .LEDcolor = newColor, .Text = Pin.ToString, .TTip = Ports(4).GetInfo(n - 124 + 1)})
                    If Pin = 16 Then Pin = 25 Else Pin += 1
                Next
                For n As Integer = 221 To 228
                    newLEDs.Add(New SmallViewForm.newLED With {.LEDno = n, .LEDcolor = newColor, .Text = Pin.ToString, .TTip = Ports(4).GetInfo(n - 221 + 13 + 1)})
                    Pin += 1
                Next

            ' AXBB: port 1 has 17 pins on LEDs 1..17, port 2 has 6 pins on LEDs 69..74 and port 3
            ' has 17 pins on LEDs 86..102, matching UpdateType3.
            Case 3  'AXBB
                Shift = 0
                For n As Integer = 1 To 17
                    newColor = IIf(Ports(0).GetPinDir(n) = DigitalPort.IO.Input, SmallViewForm.LEDcolor.Green, SmallViewForm.LEDcolor.Red)
                    newLEDs.Add(New SmallViewForm.newLED With {.LEDno = Shift + n, .LEDcolor = newColor, .Text = n.ToString, .TTip = GetToolTip(1, n)})
                Next
                newLEDs.Add(New SmallViewForm.newLED With {.LEDno = -1, .LEDcolor = SmallViewForm.LEDcolor.Orange, .Text = ""})
                Shift = 68
                For n As Integer = 1 To 6
                    newColor = IIf(Ports(1).GetPinDir(n) = DigitalPort.IO.Input, SmallViewForm.LEDcolor.Green, SmallViewForm.LEDcolor.Red)
                    newLEDs.Add(New SmallViewForm.newLED With {.LEDno = Shift + n, .LEDcolor = newColor, .Text = n.ToString, .TTip = GetToolTip(2, n)})
                Next
                newLEDs.Add(New SmallViewForm.newLED With {.LEDno = -1, .LEDcolor = SmallViewForm.LEDcolor.Orange, .Text = ""})
                Shift = 85
                For n As Integer = 1 To 17
                    newColor = IIf(Ports(2).GetPinDir(n) = DigitalPort.IO.Input, SmallViewForm.LEDcolor.Green, SmallViewForm.LEDcolor.Red)
                    newLEDs.Add(New SmallViewForm.newLED With {.LEDno = Shift + n, .LEDcolor = newColor, .Text = n.ToString, .TTip = GetToolTip(3, n)})
                Next
        End Select

        svForm.AddLEDs(newLEDs)
        ' The main form hides while the small view is shown; SmallViewCloseCallback shows it
        ' again.
        Me.Hide()
        svForm.Show()
        ' A worker waits for the small view to report Ready before setting UpdateSmallView, so
        ' UpdateControls never calls UpdateLEDs on a view that is not yet set up.
        Dim newThread As Threading.Thread = New Threading.Thread(AddressOf StartSVUpdateThread)
        newThread.CurrentCulture = Thread.CurrentThread.CurrentCulture
        newThread.Start()
    End Sub

    Private Sub StartSVUpdateThread()
        While Not svForm.Ready
            Thread.Sleep(20)
        End While
        UpdateSmallView = True
    End Sub

    ''' <summary>
    ''' Called by the small view when it closes; UpdateControls then resumes refreshing this form's
    ''' own tabs.
    ''' </summary>
    Friend Sub SmallViewCloseCallback()
        UpdateSmallView = False
        Me.Show()
    End Sub

    ''' <summary>
    ''' Port is 1-based, as shown on the tabs. No return type is declared, so the function returns
    ''' Object. For example, port 1 pin 2 as an input labelled "X Limit -" gives "[Pin I2, Input] X
    ''' Limit -".
    ''' </summary>
    Private Function GetToolTip(ByVal port As Integer, ByVal pin As Integer)
        Dim res As String
        If Ports(port - 1).GetPinDir(pin) = DigitalPort.IO.Input Then
            res = "[Pin I" + pin.ToString + ", Input] " + Ports(port - 1).GetInfo(pin)
        Else
            res = "[Pin O" + pin.ToString + ", Output] " + Ports(port - 1).GetInfo(pin)
        End If
        Return res
    End Function

    '''
    ''' Set variables according to the current device
    '''
    Private Sub SetDeviceType()
        ' Keeps the text from the first case-sensitive "UC" or "AX" onward, so "... UC300ETH_5LPT"
        ' becomes "UC300ETH_5LPT". Text with neither is reported and replaced by "UC100". The
        ' overload repeats the same search, which then matches at position 1 and leaves the string
        ' unchanged.
        Dim DeviceName As String = UC.Getfield(True, 907)   ' License text
        If InStr(DeviceName, "UC", CompareMethod.Binary) > 0 Then
            DeviceName = Mid(DeviceName, InStr(DeviceName, "UC", CompareMethod.Binary))
        ElseIf InStr(DeviceName, "AX", CompareMethod.Binary) > 0 Then
            DeviceName = Mid(DeviceName, InStr(DeviceName, "AX", CompareMethod.Binary))
        Else
            Console.WriteLine("Pinout: Device type '" + DeviceName + "' invalid")
            AddProblem("Device type '" + DeviceName + "' invalid")
            DeviceName = "UC100"
        End If
        SetDeviceType(DeviceName) ' Set device type to UC100 if not found
    End Sub


    Private Sub SetDeviceType(ByVal devstr As String)
        ' Read for foreign profiles too, but only the live-profile title shows it.
        isDemo = UC.GetLED(218) ' 218 = Demo indicator LED

        Dim DeviceName As String = devstr
        If InStr(DeviceName, "UC", CompareMethod.Binary) > 0 Then
            DeviceName = Mid(DeviceName, InStr(DeviceName, "UC", CompareMethod.Binary))
        ElseIf InStr(DeviceName, "AX", CompareMethod.Binary) > 0 Then
            DeviceName = Mid(DeviceName, InStr(DeviceName, "AX", CompareMethod.Binary))
        Else
            Console.WriteLine("Pinout: Device type '" + DeviceName + "' invalid")
            AddProblem("Device type '" + DeviceName + "' invalid")
            DeviceName = "UC100"
        End If

        ' Device is the full trimmed variant; Core is the text before the first underscore, so
        ' "UC300ETH_M44" gives Core "UC300ETH", and that core yields 5 ports.
        Device = DeviceName.Trim
        If InStr(DeviceName, "_", CompareMethod.Binary) > 0 Then
            Core = Strings.Left(DeviceName, InStr(DeviceName, "_", CompareMethod.Binary) - 1)
        Else
            Core = DeviceName
        End If
        Select Case Core
            Case "UC100" : DevicePorts = 1
            Case "UC300", "UC300ETH" : DevicePorts = 5
            Case "UC400ETH" : DevicePorts = 2
            Case "AXBB" : DevicePorts = 3
            ' An unrecognised core still gets one port, so the type 0 layout has something to
            ' build; the title then shows "???".
            Case Else : DevicePorts = 1 : Core = "???"
        End Select
        ' Defaults are restored first because this runs again on every profile switch. Variants
        ' not listed, such as plain "UC100" or "UC400ETH", get type 0 with no analog tab. The
        ' AnalogPage values equal the number of port tabs plus one.
        AnalogPage = -1
        DisplayType = 0
        DB25CheckPort = 0
        Select Case Device
            Case "UC300_5LPT", "UC300ETH_5LPT", "UC300ETH_UB1" : AnalogPage = 6
            Case "UC300ETH_M45" : AnalogPage = 6
            Case "UC300_5441", "UC300_Hi", "UC300_Low", "UC300ETH_5441", "UC300ETH_Hi", "UC300ETH_Low" : AnalogPage = 5 : DisplayType = 1
            Case "UC300_M44", "UC300ETH_M44" : AnalogPage = 6 : DisplayType = 2
            Case "AXBB" : AnalogPage = 4 : DisplayType = 3
            Case "UC300_ISOBOB", "UC300ETH_ISOBOB" : AnalogPage = -1 : DisplayType = -1
        End Select

        ' Buttons are set so that only the action leading back to the other profile mode is
        ' offered.
        If IsForeign Then
            Text = "Pin mapping - Core: " + Core + ", device: " + Device + " - Foreign profile"
            lInfo.Text = ""
            btnResetFnM.Enabled = False
            btnUCCNC.Enabled = True
            btnSmallView.Enabled = False
        Else
            Text = "Pin mapping - Core: " + Core + ", device: " + Device + IIf(isDemo, " - DEMO", "")
            lInfo.Text = "This plugin uses the current profile as data source. If you have made any changes to the pin settings, then save settings" & Chr(13) & Chr(10) & _
                         " in UCCNC configuration and press Reload settings."
            btnResetFnM.Enabled = True
            btnUCCNC.Enabled = False
            btnSmallView.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Resets each built port control, then applies the board's fixed labels again before
    ''' LoadSettings appends the profile's functions. Type 1 always resets four controls, because
    ''' BuildType1 creates four regardless of DevicePorts. The tabs and device type are kept, so a
    ''' changed device needs a profile switch instead.
    ''' </summary>
    Friend Sub Reload()
        PluginMain.FormIsReady = False
        Select Case DisplayType
            Case 0 'UC100, UC300, UC330
                For i As Integer = 0 To DevicePorts - 1
                    Ports(i).Reset()
                Next
                If AnalogPage > 0 Then Analog.Reset()
                If Device = "UC300ETH_UB1" Then SetUB1Pins()

            Case 1 '5441
                For i As Integer = 0 To 3
                    Ports(i).Reset()
                Next
                If AnalogPage > 0 Then Analog.Reset()
                Set5441Pins()

            Case 2 'M44
                For i As Integer = 0 To DevicePorts - 1
                    Ports(i).Reset()
                Next
                If AnalogPage > 0 Then Analog.Reset()
                SetM44Pins()

            Case 3 'AXBB
                For i As Integer = 0 To DevicePorts - 1
                    Ports(i).Reset()
                Next
                If AnalogPage > 0 Then Analog.Reset()
        End Select
        LoadSettings()
        PluginMain.FormIsReady = Not IsForeign
    End Sub

    Private Sub LoadFnMonitor()
        ' A foreign profile shows only explanatory labels and the loaded file name; no LEDs are
        ' created, and UpdateFnMonitor is not reached because readiness stays false.
        If IsForeign Then
            Dim cLabel As Label
            cLabel = New Label
            With cLabel
                .Location = New Point(10, 33)
                .Size = New Size(400, 13)
                .Text = "Function monitor is not available while a foreign profile is loaded."
            End With
            tpIOFn.Controls.Add(cLabel) : cLabel = Nothing

            cLabel = New Label
            With cLabel
                .Location = New Point(10, 63)
                .Size = New Size(400, 13)
                .Text = "Loaded profile:"
            End With
            tpIOFn.Controls.Add(cLabel) : cLabel = Nothing

            cLabel = New Label
            With cLabel
                .Location = New Point(10, 83)
                .Size = New Size(400, 26)
                .Text = ForeignProfileName
            End With
            tpIOFn.Controls.Add(cLabel) : cLabel = Nothing
        Else
            Try
                ' LED numbers and drawn states are cleared so that rows missing from the new
                ' columns are skipped by UpdateFnMonitor.
                For c As Integer = 0 To 3
                    For n As Integer = 0 To 19
                        FnLEDNum(c, n) = 0
                        FnLEDState(c, n) = False
                    Next
                Next

                Dim Numstr() As String
                Dim MsgStr As String
                Dim cLabel As Label
                For c As Integer = 0 To 3
                    ColStr(c) = Ini.ReadString("FunctionMonitor", "Column" + (c + 1).ToString)
                    If ColStr(c) = "" Then Continue For

                    Dim idx As Integer = 0
                    ' Each entry is "Type,LED,Label", and entries are separated by "|". An empty
                    ' entry still advances idx, so "||" leaves a blank row. Entries past the 20th
                    ' are ignored. For example, "I,38,X Limit -" as the first entry of Column1
                    ' becomes a green input LED for host LED 38 at (12, 12).
                    For Each MsgStr In ColStr(c).Split("|")
                        If Not (MsgStr = "") And idx <= 19 Then
                            Numstr = MsgStr.Split(",")

                            FnLEDNum(c, idx) = Convert.ToInt32(Numstr(1))
                            Select Case Numstr(0).ToUpper.Trim
                                Case "O" : FnLEDType(c, idx) = 1 : FnLEDNeg(c, idx) = False
                                Case "NO" : FnLEDType(c, idx) = 1 : FnLEDNeg(c, idx) = True
                                Case "I" : FnLEDType(c, idx) = 2 : FnLEDNeg(c, idx) = False
                                Case "NI" : FnLEDType(c, idx) = 2 : FnLEDNeg(c, idx) = True
                                Case "F" : FnLEDType(c, idx) = 3 : FnLEDNeg(c, idx) = False
                                Case "NF" : FnLEDType(c, idx) = 3 : FnLEDNeg(c, idx) = True
                                ' An unknown type letter zeroes the LED number, so that entry
                                ' creates nothing and stays blank.
                                Case Else : FnLEDNum(c, idx) = 0
                            End Select
                            If FnLEDNum(c, idx) <> 0 Then
                                FnLED(c, idx) = New PictureBox
                                With FnLED(c, idx)
                                    ' Columns are 110 px apart and rows 22 px apart; the label
                                    ' sits just right of its 16 px LED.
                                    .Location = New Point(12 + c * 110, 12 + idx * 22)
                                    .Image = My.Resources.LEDOff
                                    .Size = New Size(16, 16)
                                End With
                                tpIOFn.Controls.Add(FnLED(c, idx))

                                cLabel = New Label
                                With cLabel
                                    .Location = New Point(30 + c * 110, 13 + idx * 22)
                                    .Size = New Size(90, 13)
                                    .Text = Numstr(2)
                                End With
                                tpIOFn.Controls.Add(cLabel) : cLabel = Nothing
                            End If
                        End If
                        idx += 1
                    Next
                Next
            Catch ex As Exception
                ' A malformed entry, such as one with too few commas or a non-numeric LED, stops
                ' parsing at that point. Controls already added stay, and the error goes to the
                ' function-monitor problems.
                Console.WriteLine("Pinout: LoadFn - data error - " + ex.Message)
                AddFnProblem("LoadFn - data error - " + ex.Message)
            End Try
        End If
    End Sub
    '''
    ''' Initialize the form
    '''
    Private Sub BuildForm()
        ' A board without ports (ISOBOB) has nothing to switch.
        btnConnector.Enabled = DisplayType >= 0
        ' Build errors go only to the console and do not reach the problem list.
        Try
            Select Case DisplayType
                Case 0  'UC100, UC300, UC330
                    BuildType0()
                Case 1  '5441
                    BuildType1()
                Case 2  'M44
                    BuildType2()
                Case 3  'AXBB
                    BuildType3()
            End Select
        Catch ex As Exception
            Console.WriteLine("Pinout (BuildForm): " + ex.Message)
            Console.WriteLine("Pinout (BuildForm): " + ex.StackTrace)
        End Try
    End Sub

    '''
    ''' Build normal port arrangement (UC100, UC300, UC330)
    '''
    Private Sub BuildType0()
        ' On UB1, the first three ports use the UB1 control and the connector toggle follows the
        ' fourth port. UC100 starts in the DB25 view.
        Dim UB1 As Boolean = Device = "UC300ETH_UB1" ' UB1 specialities
        If UB1 Then DB25CheckPort = 3

        Dim page As TabPage
        Dim ioport As DigitalPort
        For p As Integer = 1 To DevicePorts
            page = New TabPage
            If UB1 And p < 4 Then
                ioport = New UB1Port
            Else
                ioport = New LPTPort
            End If
            With ioport
                .Location = New Point(11, 6)
                .TabStop = False
                If Device = "UC100" Then .SetDB25()
            End With
            With page
                .BackColor = SystemColors.Control
                .Size = New Size(454, 446)
                .Text = "I/O port " + p.ToString
                .Controls.Add(ioport)
            End With
            tcPorts.TabPages.Add(page)
            Ports(p - 1) = ioport
        Next

        ' Fixed port directions per variant; variants not listed keep the controls' own default
        ' directions.
        Select Case Device
            Case "UC100" : Ports(0).SetAsOutputPort()
            Case "UC300_5LPT", "UC300ETH_5LPT" : Ports(0).SetAsInputPort() : Ports(1).SetAsOutputPort() : Ports(2).SetAsOutputPort() : Ports(3).SetAsInputPort() : Ports(4).SetAsInputPort()
            Case "UC300ETH_UB1" : Ports(0).SetAsInputPort() : Ports(1).SetAsOutputPort() : Ports(2).SetAsOutputPort() : Ports(3).SetAsInputPort() : Ports(4).SetAsInputPort() : SetUB1Pins()
            Case "UC300ETH_M45" : Ports(0).SetAsOutputPort() : Ports(1).SetAsInputPort() : Ports(2).SetAsInputPort() : Ports(3).SetAsOutputPort() : Ports(4).SetAsInputPort()
            Case "UC400ETH" : Ports(0).SetAsOutputPort() : Ports(1).SetAsOutputPort()
        End Select

        If AnalogPage > 0 Then
            Dim anpage As AnalogPort
            ' M45 and UB1 show a two-channel analog control; the other type 0 boards with an
            ' analog tab use Analog300.
            If Device = "UC300ETH_M45" Or Device = "UC300ETH_UB1" Then
                anpage = New Analog2Ports
            Else
                anpage = New Analog300
            End If
            page = New TabPage
            With anpage
                .Location = New Point(11, 6)
                .TabStop = False
            End With
            With page
                .BackColor = SystemColors.Control
                .Size = New Size(454, 446)
                .Text = "Analog ports"
                .Controls.Add(anpage)
            End With
            tcPorts.TabPages.Add(page)
            Analog = anpage
        End If
    End Sub

    ''' <summary>
    ''' Colours and labels the UB1 pins. Later calls overwrite earlier ones, so the order matters.
    ''' Port 1 pin 2 first gets "[X102]" and then "[OSSD]". Port 1 pins 3..10 end as "[X1nn,
    ''' Safety]". Port 2 pins 2..9 get their colour in the loop and their axis labels afterwards.
    ''' </summary>
    Private Sub SetUB1Pins()
        Ports(0).SetPinColor(1, Color.FromArgb(255, 255, 204, 153)) : Ports(0).SetInfo(1, "[K1]")
        Ports(1).SetPinColor(1, Color.FromArgb(255, 153, 255, 204)) : Ports(1).SetInfo(1, "[Y201/SPD]")
        Ports(2).SetPinColor(1, Color.FromArgb(255, 153, 255, 204)) : Ports(2).SetInfo(1, "[Y301]")
        Ports(3).SetPinColor(1, Color.FromArgb(255, 153, 255, 204)) : Ports(3).SetInfo(1, "[Y401]")
        Ports(4).SetPinColor(1, Color.FromArgb(255, 153, 255, 204)) : Ports(4).SetInfo(1, "[Y501]")
        For p As Integer = 2 To 9
            ' "D2" pads to two digits, so p = 2 gives "[X102]" and p = 10 gives "[X110]".
            Ports(0).SetPinColor(p, Color.FromArgb(255, 253, 233, 217)) : Ports(0).SetInfo(p, "[X1" + p.ToString("D2") + "]")
            Ports(1).SetPinColor(p, Color.FromArgb(255, 255, 153, 255))
            Ports(2).SetPinColor(p, Color.FromArgb(255, 153, 255, 204)) : Ports(2).SetInfo(p, "[Y3" + p.ToString("D2") + "]")
            Ports(3).SetPinColor(p, Color.FromArgb(255, 253, 233, 217)) : Ports(3).SetInfo(p, "[X4" + p.ToString("D2") + "]")
            Ports(4).SetPinColor(p, Color.FromArgb(255, 253, 233, 217)) : Ports(4).SetInfo(p, "[X5" + p.ToString("D2") + "]")
        Next

        Ports(0).SetPinColor(2, Color.FromArgb(255, 255, 255, 102)) : Ports(0).SetInfo(2, "[OSSD]")
        Ports(1).SetInfo(2, "[XS]") : Ports(1).SetInfo(3, "[XD]")
        Ports(1).SetInfo(4, "[YS]") : Ports(1).SetInfo(5, "[YD]")
        Ports(1).SetInfo(6, "[ZS]") : Ports(1).SetInfo(7, "[ZD]")
        Ports(1).SetInfo(8, "[AS]") : Ports(1).SetInfo(9, "[AD]")
        For p As Integer = 10 To 13
            Ports(0).SetPinColor(p, Color.FromArgb(255, 253, 233, 217)) : Ports(0).SetInfo(p, "[X1" + p.ToString("D2") + "]")
            Ports(1).SetPinColor(p, Color.FromArgb(255, 253, 233, 217)) : Ports(1).SetInfo(p, "[X2" + p.ToString("D2") + "]")
            Ports(2).SetPinColor(p, Color.FromArgb(255, 197, 217, 241)) : Ports(2).SetInfo(p, "[X3" + p.ToString("D2") + "]")
            Ports(3).SetPinColor(p, Color.FromArgb(255, 253, 233, 217)) : Ports(3).SetInfo(p, "[X4" + p.ToString("D2") + "]")
            Ports(4).SetPinColor(p, Color.FromArgb(255, 253, 233, 217)) : Ports(4).SetInfo(p, "[X5" + p.ToString("D2") + "]")
        Next
        For p As Integer = 3 To 10
            Ports(0).SetInfo(p, "[X1" + p.ToString("D2") + ", Safety]")
        Next

        Ports(0).SetPinColor(14, Color.FromArgb(255, 255, 204, 153)) : Ports(0).SetInfo(14, "[K2]")
        Ports(1).SetPinColor(14, Color.FromArgb(255, 102, 255, 102)) : Ports(1).SetInfo(14, "[CP]")
        Ports(2).SetPinColor(14, Color.FromArgb(255, 153, 255, 204)) : Ports(2).SetInfo(14, "[Y314]")
        Ports(3).SetPinColor(14, Color.FromArgb(255, 153, 255, 204)) : Ports(3).SetInfo(14, "[Y414]")
        Ports(4).SetPinColor(14, Color.FromArgb(255, 153, 255, 204)) : Ports(4).SetInfo(14, "[Y514]")

        Ports(0).SetPinColor(15, Color.FromArgb(255, 253, 233, 217)) : Ports(0).SetInfo(15, "[X115]")
        Ports(1).SetPinColor(15, Color.FromArgb(255, 253, 233, 217)) : Ports(1).SetInfo(15, "[X215]")
        Ports(2).SetPinColor(15, Color.FromArgb(255, 197, 217, 241)) : Ports(2).SetInfo(15, "[X315]")
        Ports(3).SetPinColor(15, Color.FromArgb(255, 253, 233, 217)) : Ports(3).SetInfo(15, "[X415]")
        Ports(4).SetPinColor(15, Color.FromArgb(255, 253, 233, 217)) : Ports(4).SetInfo(15, "[X515]")

        Ports(0).SetPinColor(16, Color.FromArgb(255, 255, 153, 255)) : Ports(0).SetInfo(16, "[CS]")
        Ports(1).SetPinColor(16, Color.FromArgb(255, 255, 153, 255)) : Ports(1).SetInfo(16, "[BS]")
        Ports(2).SetPinColor(16, Color.FromArgb(255, 153, 255, 204)) : Ports(2).SetInfo(16, "[Y316]")
        Ports(3).SetPinColor(16, Color.FromArgb(255, 153, 255, 204)) : Ports(3).SetInfo(16, "[Y416]")
        Ports(4).SetPinColor(16, Color.FromArgb(255, 255, 204, 153)) : Ports(4).SetInfo(16, "[Y516/K4]")

        Ports(0).SetPinColor(17, Color.FromArgb(255, 255, 153, 255)) : Ports(0).SetInfo(17, "[CD]")
        Ports(1).SetPinColor(17, Color.FromArgb(255, 255, 153, 255)) : Ports(1).SetInfo(17, "[BD]")
        Ports(2).SetPinColor(17, Color.FromArgb(255, 255, 204, 153)) : Ports(2).SetInfo(17, "[K3]")
        Ports(3).SetPinColor(17, Color.FromArgb(255, 153, 255, 204)) : Ports(3).SetInfo(17, "[Y417]")
        Ports(4).SetPinColor(17, Color.FromArgb(255, 255, 204, 153)) : Ports(4).SetInfo(17, "[Y517/K5/2ndCP]")
    End Sub

    '''
    ''' Build 5441's pointless layout
    '''
    Private Sub BuildType1()
        ' Builds two input halves of 27 pins each, titled 1-27 and 28-54. The two output controls
        ' go into slots 2 and 3, which is why Ports(p + 1) is used.
        Dim page As TabPage
        Dim ioport As DigitalPort
        For p As Integer = 1 To 2 ' Inputs
            page = New TabPage
            ioport = New In5441
            With ioport
                .Location = New Point(11, 4)
                .TabStop = False
            End With
            With page
                .BackColor = SystemColors.Control
                .Size = New Size(454, 446)
                .Text = "Inputs " + (1 + (p - 1) * 27).ToString + "-" + (p * 27).ToString
                .Controls.Add(ioport)
            End With
            tcPorts.TabPages.Add(page)
            Ports(p - 1) = ioport
        Next
        For p As Integer = 1 To 2 ' Outputs
            page = New TabPage
            ioport = New Out5441
            With ioport
                .Location = New Point(11, 4)
                .TabStop = False
            End With
            With page
                .BackColor = SystemColors.Control
                .Size = New Size(454, 446)
                If p = 1 Then
                    .Text = "Outputs 1-21"
                Else
                    .Text = "Outputs 22-41"
                End If
                .Controls.Add(ioport)
            End With
            tcPorts.TabPages.Add(page)
            Ports(p + 1) = ioport
        Next
        ' The second output page covers outputs 22..41, only 20 pins, so its 21st pin is hidden.
        Ports(3).HidePin(21, True)

        If AnalogPage > 0 Then
            Dim anpage As Analog4Ports
            anpage = New Analog4Ports
            page = New TabPage
            With anpage
                .Location = New Point(11, 6)
                .TabStop = False
            End With
            With page
                .BackColor = SystemColors.Control
                .Size = New Size(454, 446)
                .Text = "Analog ports"
                .Controls.Add(anpage)
            End With
            tcPorts.TabPages.Add(page)
            Analog = anpage
        End If

        Set5441Pins()
        ' Disabled here, after BuildForm has enabled it, because the 5441 controls have no
        ' connector view to switch.
        btnConnector.Enabled = False
    End Sub

    ''' <summary>
    ''' Numbers the halves consecutively: Ports(1) pin 1 is "[In28]" and Ports(3) pin 1 is
    ''' "[Out22]", matching the page titles and ProcessPinInfo's split.
    ''' </summary>
    Private Sub Set5441Pins()
        For p As Integer = 0 To 1
            For i As Integer = 1 To 27
                Ports(p).SetInfo(i, "[In" + ((p * 27) + i).ToString + "]")
            Next
        Next

        For p As Integer = 2 To 3
            For i As Integer = 1 To 21
                Ports(p).SetInfo(i, "[Out" + ((p - 2) * 21 + i).ToString + "]")
            Next
        Next
    End Sub

    '''
    ''' Build M44's customized layout
    '''
    Private Sub BuildType2()
        Dim page As TabPage
        Dim ioport As DigitalPort
        ' The three LPT-style ports hide pin 26; ports 4 and 5 use a 21-pin control for the
        ' connector pins 5..16 and 25..33.
        For p As Integer = 1 To 5
            page = New TabPage
            If p < 4 Then
                ioport = New LPTPort : ioport.HidePin(26, True)
            Else
                ioport = New IO21PinPort
            End If
            With ioport
                .Location = New Point(11, 6)
                .TabStop = False
            End With
            With page
                .BackColor = SystemColors.Control
                .Size = New Size(454, 446)
                If p = 4 Then
                    .Text = "Input port"
                ElseIf p = 5 Then
                    .Text = "Output port"
                Else
                    .Text = "I/O port " + p.ToString
                End If
                .Controls.Add(ioport)
            End With
            tcPorts.TabPages.Add(page)
            Ports(p - 1) = ioport
        Next

        Ports(0).SetAsOutputPort()
        Ports(1).SetAsInputPort()
        Ports(2).SetAsInputPort()
        Ports(3).SetAsInputPort()
        Ports(4).SetAsOutputPort()

        If AnalogPage > 0 Then
            Dim anpage As AnalogPort
            anpage = New Analog2Ports
            page = New TabPage
            With anpage
                .Location = New Point(11, 6)
                .TabStop = False
            End With
            With page
                .BackColor = SystemColors.Control
                .Size = New Size(454, 446)
                .Text = "Analog ports"
                .Controls.Add(anpage)
            End With
            tcPorts.TabPages.Add(page)
            Analog = anpage
        End If

        SetM44Pins()
    End Sub

    Private Sub SetM44Pins()
        ' Control index idx 1..12 carries connector pins 5..16, and 13..21 carries 25..33; for
        ' example, idx 13 is "[4/I25]". ProcessPinInfo undoes this with pin-4 and pin-12.
        Dim idx As Integer = 1
        For i As Integer = 5 To 16
            Ports(3).SetInfo(idx, "[4/I" & i.ToString & "]")
            Ports(4).SetInfo(idx, "[5/O" & i.ToString & "]")
            idx += 1
        Next
        For i As Integer = 25 To 33
            Ports(3).SetInfo(idx, "[4/I" & i.ToString & "]")
            Ports(4).SetInfo(idx, "[5/O" & i.ToString & "]")
            idx += 1
        Next
    End Sub
    '''
    ''' Build AXBB layout
    '''
    Private Sub BuildType3()
        ' The connector toggle follows the third port, the only LPT-style one here; its fixed
        ' direction is set below.
        DB25CheckPort = 2

        Dim page As TabPage
        Dim ioport As DigitalPort
        For p As Integer = 1 To DevicePorts
            page = New TabPage
            Select Case p
                Case 1 : ioport = New AXBBPort1
                Case 2 : ioport = New AXBBPort2
                Case Else : ioport = New LPTPort
            End Select
            With ioport
                .Location = New Point(11, 6)
                .TabStop = False
            End With
            With page
                .BackColor = SystemColors.Control
                .Size = New Size(454, 446)
                Select Case p
                    Case 1 : .Text = "Output port " + p.ToString
                    Case 2 : .Text = "Input port " + p.ToString
                    Case Else : .Text = "I/O port " + p.ToString
                End Select
                .Controls.Add(ioport)
            End With
            tcPorts.TabPages.Add(page)
            Ports(p - 1) = ioport
        Next
        Ports(2).SetAsOutputPort()

        If AnalogPage > 0 Then
            Dim anpage As AnalogPort
            anpage = New AnalogAXBB
            page = New TabPage
            With anpage
                .Location = New Point(11, 6)
                .TabStop = False
            End With
            With page
                .BackColor = SystemColors.Control
                .Size = New Size(454, 446)
                .Text = "Analog ports"
                .Controls.Add(anpage)
            End With
            tcPorts.TabPages.Add(page)
            Analog = anpage
        End If
    End Sub

    ''' <summary>
    ''' The host's pin functions: section, key prefix (the keys are prefix + "port", "pin" and
    ''' "activelow"), the text shown on the pin and its direction. The host's own key names are kept
    ''' here only; the README names this table.
    ''' </summary>
    Private Shared ReadOnly PinFunctions(,) As String = {
        {"IOsetup", "Xlimitminus", "X Limit -", "I"}, {"IOsetup", "Ylimitminus", "Y Limit -", "I"}, {"IOsetup", "Zlimitminus", "Z Limit -", "I"},
        {"IOsetup", "Alimitminus", "A Limit -", "I"}, {"IOsetup", "Blimitminus", "B Limit -", "I"}, {"IOsetup", "Climitminus", "C Limit -", "I"},
        {"IOsetup", "Xlimitplus", "X Limit +", "I"}, {"IOsetup", "Ylimitplus", "Y Limit +", "I"}, {"IOsetup", "Zlimitplus", "Z Limit +", "I"},
        {"IOsetup", "Alimitplus", "A Limit +", "I"}, {"IOsetup", "Blimitplus", "B Limit +", "I"}, {"IOsetup", "Climitplus", "C Limit +", "I"},
        {"IOsetup", "Xhome", "X Home", "I"}, {"IOsetup", "Yhome", "Y Home", "I"}, {"IOsetup", "Zhome", "Z Home", "I"},
        {"IOsetup", "Ahome", "A Home", "I"}, {"IOsetup", "Bhome", "B Home", "I"}, {"IOsetup", "Chome", "C Home", "I"},
        {"IOsetup", "Estop", "E-Stop", "I"}, {"IOsetup", "Probe", "Probe", "I"}, {"IOsetup", "Index", "Index", "I"},
        {"IOsetup", "THCon", "THC on", "I"}, {"IOsetup", "THCup", "THC up", "I"}, {"IOsetup", "THCdown", "THC down", "I"},
        {"IOsetup", "MPGA", "MPG A", "I"}, {"IOsetup", "MPGB", "MPG B", "I"}, {"IOsetup", "EncoderA", "Encoder A", "I"}, {"IOsetup", "EncoderB", "Encoder B", "I"},
        {"IOsetup", "M3", "M3 Spindle CW", "O"}, {"IOsetup", "M4", "M4 Spindle CCW", "O"}, {"IOsetup", "M7", "M7 Mist", "O"}, {"IOsetup", "M8", "M8 Flood", "O"},
        {"IOsetup", "Spindlepwm", "Spindle PWM", "O"},
        {"IOsetup", "Xenable", "Enable X", "O"}, {"IOsetup", "Yenable", "Enable Y", "O"}, {"IOsetup", "Zenable", "Enable Z", "O"},
        {"IOsetup", "Aenable", "Enable A", "O"}, {"IOsetup", "Benable", "Enable B", "O"}, {"IOsetup", "Cenable", "Enable C", "O"},
        {"Axissetup", "Xstep", "X Step", "O"}, {"Axissetup", "Xdir", "X Dir", "O"}, {"Axissetup", "Ystep", "Y Step", "O"}, {"Axissetup", "Ydir", "Y Dir", "O"},
        {"Axissetup", "Zstep", "Z Step", "O"}, {"Axissetup", "Zdir", "Z Dir", "O"}, {"Axissetup", "Astep", "A Step", "O"}, {"Axissetup", "Adir", "A Dir", "O"},
        {"Axissetup", "Bstep", "B Step", "O"}, {"Axissetup", "Bdir", "B Dir", "O"}, {"Axissetup", "Cstep", "C Step", "O"}, {"Axissetup", "Cdir", "C Dir", "O"}}

    ''' <summary>
    ''' Fills every pin's text from the profile (the live one or the foreign file): the host's pin
    ''' functions, the analog channels' variables and attachments, and the pins that the enabled
    ''' FaultSignals and Probing plug-ins use.
    ''' </summary>
    Private Sub LoadSettings()
        ' Each table row becomes one SetPinInfo call with the keys prefix+"port", prefix+"pin" and
        ' prefix+"activelow". For example, "Xhome" reads IOsetup/Xhomeport, Xhomepin and
        ' Xhomeactivelow. A direction column of "I" requires an input pin; anything else requires
        ' an output pin.
        For i As Integer = 0 To PinFunctions.GetLength(0) - 1
            Dim key As String = PinFunctions(i, 1)
            SetPinInfo(PinFunctions(i, 0), key + "port", key + "pin", key + "activelow", PinFunctions(i, 2), If(PinFunctions(i, 3) = "I", DigitalPort.IO.Input, DigitalPort.IO.Output))
        Next

        If AnalogPage > 0 Then
            ' Always walks four channels, even for two-channel controls. A variable of "0" shows
            ' as empty and others as "#n". Attachment text is appended to whatever the control
            ' already shows.
            For ch As Integer = 1 To 4
                Analog.SetAnInVar(ch, VarInfo(ReadKey("Analogsetup", "Input" + ch.ToString + "var", "0")))
                Analog.SetAnOutVar(ch, VarInfo(ReadKey("Analogsetup", "Output" + ch.ToString + "var", "0")))
                Dim attach As String = ReadKey("Analogsetup", "Input" + ch.ToString + "attach", "")
                Analog.AttachToAnInput(ch) = AddInfo(Analog.AttachToAnInput(ch), attach)
            Next
        End If

        ' The host's triggers: an input pin presses a button, an output pin follows an LED.
        For n As Integer = 1 To 16
            Dim trigger As String = "Inputtrigger" + n.ToString
            ' A trigger code of "0" means the trigger is unused. A non-integer code is reported
            ' and skipped. Output triggers use the overload without an active-low key, so their
            ' text never gets the "/" prefix.
            Dim code As String = ReadKey("Triggers", trigger + "button", "0")
            If Not Integer.TryParse(code, Nothing) Then
                InvalidData("Triggers", trigger + "button", code, "Integer")
            ElseIf code <> "0" Then
                SetPinInfo("Triggers", trigger + "port", trigger + "pin", trigger + "activelow", ButtonDesc(code), DigitalPort.IO.Input)
            End If
            trigger = "Outputtrigger" + n.ToString
            code = ReadKey("Triggers", trigger + "LED", "0")
            If Not Integer.TryParse(code, Nothing) Then
                InvalidData("Triggers", trigger + "LED", code, "Integer")
            ElseIf code <> "0" Then
                SetPinInfo("Triggers", trigger + "port", trigger + "pin", LEDDesc(code), DigitalPort.IO.Output)
            End If
        Next

        If IsPluginEnabled("FaultSignals.dll") Then
            ' Only slots whose Enable key parses as True are placed; the description falls back to
            ' "Fault signal n".
            For n As Integer = 1 To 15
                Dim enabledstr As String = ReadKey("FaultSignals", "Enable" + n.ToString, "False")
                Dim enabled As Boolean
                If Not Boolean.TryParse(enabledstr, enabled) Then
                    InvalidData("FaultSignals", "Enable" + n.ToString, enabledstr, "Boolean")
                ElseIf enabled Then
                    SetPinInfo("FaultSignals", "Port" + n.ToString, "Pin" + n.ToString, "ActiveLow" + n.ToString,
                               ReadKey("FaultSignals", "Description" + n.ToString, "Fault signal " + n.ToString), DigitalPort.IO.Input)
                End If
            Next
        End If

        If IsPluginEnabled("Probing.dll") Then
            SetPinInfo("Probing", "BlowerPort", "BlowerPin", "BlowerActiveLow", "Blower", DigitalPort.IO.Output)
        End If
    End Sub

    ''' <summary>
    ''' Records a profile value that failed to parse as the named type, on the console and in the
    ''' profile problems.
    ''' </summary>
    Private Sub InvalidData(ByVal section As String, ByVal key As String, ByVal value As String, ByVal typestr As String)
        Console.WriteLine("Pinout: LoadSettings - [" + section + "], " + key + ", value: '" + value + "', is not " + typestr)
        AddProblem("SetPinInfo - [" + section + "], " + key + ", value: '" + value + "', is not " + typestr)
    End Sub

    ''' <summary>
    ''' The parameter is untyped, so it is Object; it is used only as a key and in messages. A value
    ''' that is not a Boolean counts as disabled and is reported.
    ''' </summary>
    Private Function IsPluginEnabled(ByVal pluginname) As Boolean
        Dim UCCNCstr As String = ReadKey("Plugins_enabled", pluginname, "False")
        Dim res As Boolean = False
        If Not Boolean.TryParse(UCCNCstr, res) Then
            res = False
            Console.WriteLine("Pinout: LoadSettings - [Plugins_enabled], " + pluginname + ", value: '" + UCCNCstr + "' is invalid")
            AddProblem("SetPinInfo - [Plugins_enabled], " + pluginname + ", value: '" + UCCNCstr + "' is invalid")
        End If
        Return res
    End Function

    Friend Sub UpdateControls()
        ' While the small view is open, it alone is refreshed, and this form's tabs are left
        ' untouched.
        If UpdateSmallView Then
            svForm.UpdateLEDs
            Return
        End If
        ' Only the visible tab is refreshed, which limits host calls per pass; tab 0 is the
        ' function monitor and the rest go to the layout's own updater.
        Dim CurrentTab As Integer = tcPorts.SelectedIndex
        If CurrentTab = 0 Then
            UpdateFnMonitor()
        Else
            Select Case DisplayType
                Case 0 : UpdateType0(CurrentTab)
                Case 1 : UpdateType1(CurrentTab)
                Case 2 : UpdateType2(CurrentTab)
                Case 3 : UpdateType3(CurrentTab)
            End Select
        End If
    End Sub

    Private Sub UpdateFnMonitor()
        Dim state As Boolean
        For c As Integer = 0 To 3
            For n As Integer = 0 To 19
                If FnLEDNum(c, n) = 0 Then Continue For
                ' Negation by XOR: with FnLEDNeg true, an off host LED gives state True and the
                ' LED is drawn lit.
                state = UC.GetLED(FnLEDNum(c, n)) Xor FnLEDNeg(c, n)
                If state <> FnLEDState(c, n) Then
                    If state Then
                        Select Case FnLEDType(c, n)
                            Case 1 : FnLED(c, n).Image = My.Resources.LEDRed
                            Case 2 : FnLED(c, n).Image = My.Resources.LEDGreen
                            Case 3 : FnLED(c, n).Image = My.Resources.LEDOrange
                        End Select
                    Else
                        FnLED(c, n).Image = My.Resources.LEDOff
                    End If
                    FnLEDState(c, n) = state
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Page p reads host LEDs pin + offset, with offsets 0, 68, 85, 102 and 119 for pages 1..5; for
    ''' example, page 3 pin 5 reads LED 90. These offsets match the small view's Shift values.
    ''' </summary>
    Private Sub UpdateType0(ByVal page As Integer)  'UC100, UC300, UC330
        Select Case page
            Case 1
                For p As Integer = 1 To 17
                    Ports(page - 1).SetLED(p, UC.GetLED(p))
                Next
            Case 2
                For p As Integer = 1 To 17
                    Ports(page - 1).SetLED(p, UC.GetLED(p + 68))
                Next
            Case 3
                For p As Integer = 1 To 17
                    Ports(page - 1).SetLED(p, UC.GetLED(p + 85))
                Next
            Case 4
                For p As Integer = 1 To 17
                    Ports(page - 1).SetLED(p, UC.GetLED(p + 102))
                Next
            Case 5
                For p As Integer = 1 To 17
                    Ports(page - 1).SetLED(p, UC.GetLED(p + 119))
                Next

            ' This non-constant Case is tested after the port pages, so AnalogPage 6 is reached
            ' only on tab 6. It reads fields 909..912 as integers, with 0 passed as the second
            ' output argument.
            Case AnalogPage
                Analog.SetAnInValue(1, UC.Getfieldint(True, 909))
                Analog.SetAnInValue(2, UC.Getfieldint(True, 910))
                Analog.SetAnOutValue(1, UC.Getfieldint(True, 911), 0)
                Analog.SetAnOutValue(2, UC.Getfieldint(True, 912), 0)
        End Select
    End Sub

    Private Sub UpdateType1(ByVal page As Integer)  '5441
        ' ct is the pin index on the control, counted on across LED blocks. On page 1, LEDs 1..17
        ' fill pins 1..17 and LEDs 69..78 fill pins 18..27, the same blocks the small view lists.
        Dim ct As Integer = 1
        Select Case page
            Case 1
                For p As Integer = 1 To 17
                    Ports(page - 1).SetLED(ct, UC.GetLED(p))
                    ct += 1
                Next
                For p As Integer = 69 To 78
                    Ports(page - 1).SetLED(ct, UC.GetLED(p))
                    ct += 1
                Next
            Case 2
                For p As Integer = 79 To 105
                    Ports(page - 1).SetLED(ct, UC.GetLED(p))
                    ct += 1
                Next
            Case 3
                For p As Integer = 106 To 126
                    Ports(page - 1).SetLED(ct, UC.GetLED(p))
                    ct += 1
                Next
            Case 4
                For p As Integer = 127 To 136
                    Ports(page - 1).SetLED(ct, UC.GetLED(p))
                    ct += 1
                Next
                For p As Integer = 221 To 228
                    Ports(page - 1).SetLED(ct, UC.GetLED(p))
                    ct += 1
                Next
                For p As Integer = 234 To 235
                    Ports(page - 1).SetLED(ct, UC.GetLED(p))
                    ct += 1
                Next

            ' The 5441 analog control has four channels; channels 3 and 4 come from fields
            ' 2002/2003 for inputs and 2008/2009 for outputs.
            Case AnalogPage
                Analog.SetAnInValue(1, UC.Getfieldint(True, 909))
                Analog.SetAnInValue(2, UC.Getfieldint(True, 910))
                Analog.SetAnInValue(3, UC.Getfieldint(True, 2002))
                Analog.SetAnInValue(4, UC.Getfieldint(True, 2003))
                Analog.SetAnOutValue(1, UC.Getfieldint(True, 911), 0)
                Analog.SetAnOutValue(2, UC.Getfieldint(True, 912), 0)
                Analog.SetAnOutValue(3, UC.Getfieldint(True, 2008), 0)
                Analog.SetAnOutValue(4, UC.Getfieldint(True, 2009), 0)
        End Select
    End Sub

    Private Sub UpdateType2(ByVal page As Integer)  'M44
        Dim ct As Integer = 1
        Select Case page
            Case 1
                For p As Integer = 1 To 17
                    Ports(page - 1).SetLED(p, UC.GetLED(p))
                Next
            Case 2
                For p As Integer = 1 To 17
                    Ports(page - 1).SetLED(p, UC.GetLED(p + 68))
                Next
            Case 3
                For p As Integer = 1 To 17
                    Ports(page - 1).SetLED(p, UC.GetLED(p + 85))
                Next
            ' Page 4 maps LEDs 103..123 to control pins 1..21. Page 5 maps LEDs 124..136 to pins
            ' 1..13 and LEDs 221..228 to pins 14..21.
            Case 4
                For p As Integer = 103 To 123
                    Ports(page - 1).SetLED(ct, UC.GetLED(p))
                    ct += 1
                Next
            Case 5
                For p As Integer = 124 To 136
                    Ports(page - 1).SetLED(ct, UC.GetLED(p))
                    ct += 1
                Next
                For p As Integer = 221 To 228
                    Ports(page - 1).SetLED(ct, UC.GetLED(p))
                    ct += 1
                Next

            Case AnalogPage
                Analog.SetAnInValue(1, UC.Getfieldint(True, 909))
                Analog.SetAnInValue(2, UC.Getfieldint(True, 910))
                Analog.SetAnOutValue(1, UC.Getfieldint(True, 911), 0)
                Analog.SetAnOutValue(2, UC.Getfieldint(True, 912), 0)
        End Select
    End Sub

    ''' <summary>
    ''' AXBB: port 2 has only six pins (LEDs 69..74). Its analog page shows two inputs and one
    ''' output.
    ''' </summary>
    Private Sub UpdateType3(ByVal page As Integer)
        Select Case page
            Case 1
                For p As Integer = 1 To 17
                    Ports(page - 1).SetLED(p, UC.GetLED(p))
                Next
            Case 2
                For p As Integer = 1 To 6
                    Ports(page - 1).SetLED(p, UC.GetLED(p + 68))
                Next
            Case 3
                For p As Integer = 1 To 17
                    Ports(page - 1).SetLED(p, UC.GetLED(p + 85))
                Next

            Case AnalogPage
                Analog.SetAnInValue(1, UC.Getfieldint(True, 909))
                Analog.SetAnInValue(2, UC.Getfieldint(True, 910))
                Analog.SetAnOutValue(1, UC.Getfieldint(True, 911), 0)
        End Select
    End Sub

    ''' <summary>
    ''' Reads port, pin and active-low from the profile. Absent keys default to port 0, pin 0 and
    ''' not inverted. If any of the three fails to convert, the whole function is reported and left
    ''' off the pins. Convert.ToBoolean accepts "True" or "False" in any letter case.
    ''' </summary>
    Private Sub SetPinInfo(ByVal section As String, ByVal portkey As String, ByVal pinkey As String, ByVal negkey As String, ByVal infostr As String, ByVal dir As DigitalPort.IO)
        Dim port As Integer
        Dim pin As Integer
        Dim neg As Boolean
        Dim portstr As String = ReadKey(section, portkey, "0")
        Dim pinstr As String = ReadKey(section, pinkey, "0")
        Dim negstr As String = ReadKey(section, negkey, "False")
        Try
            port = Convert.ToInt32(portstr)
            pin = Convert.ToInt32(pinstr)
            neg = Convert.ToBoolean(negstr)
        Catch ex As Exception
            Console.WriteLine("Pinout: SetPinInfo - " + ex.Message + ", [" + section + "], " + portkey + ", " + pinkey + ", " + negkey + ", port: '" + portstr + "', pin: '" + pinstr + "', neg: '" + negstr + "'")
            AddProblem("SetPinInfo - " + ex.Message + ", [" + section + "], " + portkey + ", " + pinkey + ", " + negkey + ", port: '" + portstr + "', pin: '" + pinstr + "', neg: '" + negstr + "'")
            Return
        End Try
        ProcessPinInfo(section, portkey, pinkey, negkey, infostr, dir, port, pin, neg)
    End Sub

    ''' <summary>
    ''' Variant for sources that have no active-low key: the function is never shown inverted, and
    ''' the empty negkey is only passed along.
    ''' </summary>
    Private Sub SetPinInfo(ByVal section As String, ByVal portkey As String, ByVal pinkey As String, ByVal infostr As String, ByVal dir As DigitalPort.IO)
        Dim port As Integer
        Dim pin As Integer
        Dim portstr As String = ReadKey(section, portkey, "0")
        Dim pinstr As String = ReadKey(section, pinkey, "0")
        Try
            port = Convert.ToInt32(portstr)
            pin = Convert.ToInt32(pinstr)
        Catch ex As Exception
            Console.WriteLine("Pinout: SetPinInfo - " + ex.Message + ", [" + section + "], " + portkey + ", " + pinkey + ", port: '" + portstr + "', pin: '" + pinstr + "'")
            AddProblem("SetPinInfo - " + ex.Message + ", [" + section + "], " + portkey + ", " + pinkey + ", port: '" + portstr + "', pin: '" + pinstr + "'")
            Return
        End Try
        ProcessPinInfo(section, portkey, pinkey, "", infostr, dir, port, pin, False)
    End Sub

    ''' <summary>
    ''' Maps a profile port and pin to a control and pin index for the current layout. It prepends
    ''' "/" for active low, appends the text to what the pin already shows, and then checks the
    ''' direction. A zero port or pin normally means unassigned and is skipped silently, while other
    ''' out-of-range pairs are reported. Any exception from the controls is reported as a problem
    ''' rather than stopping LoadSettings.
    ''' </summary>
    Private Sub ProcessPinInfo(ByVal section As String, ByVal portkey As String, ByVal pinkey As String, ByVal negkey As String, ByVal infostr As String, ByVal dir As DigitalPort.IO, _
                               ByVal port As Integer, ByVal pin As Integer, ByVal neg As Boolean)
        Try
            Dim curval As String
            Select Case DisplayType
                Case 0  'UC100, UC300, UC330
                    ' Type 0 accepts port 1..DevicePorts and pin 1..17; pin 18 and above is out of
                    ' range.
                    If port > 0 And port <= DevicePorts And pin > 0 And pin < 18 Then
                        curval = Ports(port - 1).GetInfo(pin)
                        AddToInfo(curval, IIf(neg, "/", "") + infostr)
                        Ports(port - 1).SetInfo(pin, curval)
                        CheckIODir(Ports(port - 1).GetPinDir(pin), dir, port, pin, infostr)
                    ElseIf Not (port = 0) And Not (pin = 0) Then
                        InvalidIO(section, portkey, pinkey, infostr, dir, port, pin)
                    End If

                ' On the 5441, profile port 1 has pins 1..54, split 27 per input control, and port
                ' 2 has pins 1..41, split 21/20 across the output controls. For example, port 2
                ' pin 30 lands on Ports(3) pin 9. The reported pin stays the profile's number.
                Case 1  '5441, Pin index conversion
                    Dim shiftpin As Integer
                    If port = 1 And pin > 0 And pin < 28 Then
                        shiftpin = pin
                        curval = Ports(0).GetInfo(shiftpin)
                        AddToInfo(curval, IIf(neg, "/", "") + infostr)
                        Ports(0).SetInfo(shiftpin, curval)
                        CheckIODir(Ports(0).GetPinDir(shiftpin), dir, port, pin, infostr)
                    ElseIf port = 1 And pin > 27 And pin < 55 Then
                        shiftpin = pin - 27
                        curval = Ports(1).GetInfo(shiftpin)
                        AddToInfo(curval, IIf(neg, "/", "") + infostr)
                        Ports(1).SetInfo(shiftpin, curval)
                        CheckIODir(Ports(1).GetPinDir(shiftpin), dir, port, pin, infostr)
                    ElseIf port = 2 And pin > 0 And pin < 22 Then
                        shiftpin = pin
                        curval = Ports(2).GetInfo(shiftpin)
                        AddToInfo(curval, IIf(neg, "/", "") + infostr)
                        Ports(2).SetInfo(shiftpin, curval)
                        CheckIODir(Ports(2).GetPinDir(shiftpin), dir, port, pin, infostr)
                    ElseIf port = 2 And pin > 21 And pin < 42 Then
                        shiftpin = pin - 21
                        curval = Ports(3).GetInfo(shiftpin)
                        AddToInfo(curval, IIf(neg, "/", "") + infostr)
                        Ports(3).SetInfo(shiftpin, curval)
                        CheckIODir(Ports(3).GetPinDir(shiftpin), dir, port, pin, infostr)
                    ElseIf Not (port = 0) And Not (pin = 0) Then
                        InvalidIO(section, portkey, pinkey, infostr, dir, port, pin)
                    End If

                ' On the M44, ports 1..3 take pins 1..17 directly. Ports 4 and 5 take only 5..16,
                ' shifted by 4, and 25..33, shifted by 12. For example, port 4 pin 25 lands on
                ' control index 13 and pin 17 is reported. Within ports 1..5, any other pin, 0
                ' included, is reported.
                Case 2  ' M44, Pin index conversion + hole in ports 4-5
                    If port >= 1 And port <= 3 Then
                        If pin >= 1 And pin <= 17 Then
                            curval = Ports(port - 1).GetInfo(pin)
                            AddToInfo(curval, IIf(neg, "/", "") + infostr)
                            Ports(port - 1).SetInfo(pin, curval)
                            CheckIODir(Ports(port - 1).GetPinDir(pin), dir, port, pin, infostr)
                        Else
                            InvalidIO(section, portkey, pinkey, infostr, dir, port, pin)
                        End If

                    ElseIf port = 4 Or port = 5 Then
                        If pin >= 5 And pin <= 16 Then
                            curval = Ports(port - 1).GetInfo(pin - 4)
                            AddToInfo(curval, IIf(neg, "/", "") + infostr)
                            Ports(port - 1).SetInfo(pin - 4, curval)
                            CheckIODir(Ports(port - 1).GetPinDir(pin - 4), dir, port, pin, infostr)
                        ElseIf pin >= 25 And pin <= 33 Then
                            curval = Ports(port - 1).GetInfo(pin - 12)
                            AddToInfo(curval, IIf(neg, "/", "") + infostr)
                            Ports(port - 1).SetInfo(pin - 12, curval)
                            CheckIODir(Ports(port - 1).GetPinDir(pin - 12), dir, port, pin, infostr)
                        Else
                            InvalidIO(section, portkey, pinkey, infostr, dir, port, pin)
                        End If
                    ElseIf Not (port = 0) And Not (pin = 0) Then
                        InvalidIO(section, portkey, pinkey, infostr, dir, port, pin)
                    End If

                ' AXBB port 2 takes pins 1..6; ports 1 and 3 take pins 1..17.
                Case 3  'AXBB
                    If port = 2 And pin > 0 And pin < 7 Then
                        curval = Ports(port - 1).GetInfo(pin)
                        AddToInfo(curval, IIf(neg, "/", "") + infostr)
                        Ports(port - 1).SetInfo(pin, curval)
                        CheckIODir(Ports(port - 1).GetPinDir(pin), dir, port, pin, infostr)
                    ElseIf port > 0 And port <> 2 And port <= DevicePorts And pin > 0 And pin < 18 Then
                        curval = Ports(port - 1).GetInfo(pin)
                        AddToInfo(curval, IIf(neg, "/", "") + infostr)
                        Ports(port - 1).SetInfo(pin, curval)
                        CheckIODir(Ports(port - 1).GetPinDir(pin), dir, port, pin, infostr)
                    ElseIf Not (port = 0) And Not (pin = 0) Then
                        InvalidIO(section, portkey, pinkey, infostr, dir, port, pin)
                    End If
            End Select
        Catch ex As Exception
            Console.WriteLine("Pinout: ProcessPinInfo - " + ex.Message + ", [" + section + "], " + portkey + ", " + pinkey + ", port: " + port.ToString + ", pin: " + pin.ToString + ", neg: " + neg.ToString)
            AddProblem("ProcessPinInfo - " + ex.Message + ", [" + section + "], " + portkey + ", " + pinkey + ", port: " + port.ToString + ", pin: " + pin.ToString + ", neg: " + neg.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Message for a port/pin pair that no control on this layout holds.
    ''' </summary>
    Private Sub InvalidIO(ByVal section As String, ByVal portkey As String, ByVal pinkey As String, ByVal infostr As String, ByVal dir As DigitalPort.IO, ByVal port As Integer, ByVal pin As Integer)
        Dim msg1 As String = "Invalid I/O pin [" + section + "], " + portkey + ", " + pinkey
        Dim msg2 As String = ", port: " & port.ToString & ", pin: " + pin.ToString
        Console.WriteLine("Pinout: " + msg1 + msg2)
        AddProblem(msg1 + msg2)
    End Sub

    ''' <summary>
    ''' Appends in place through ByRef, separating with ", "; an empty addition changes nothing. For
    ''' example, "X Home" plus "/Probe" gives "X Home, /Probe".
    ''' </summary>
    Private Sub AddToInfo(ByRef oldvalue As String, ByVal addvalue As String)
        If addvalue = "" Then Exit Sub
        If oldvalue = "" Then
            oldvalue = addvalue
        Else
            oldvalue = oldvalue + ", " + addvalue
        End If
    End Sub

    ''' <summary>
    ''' Same joining rule as AddToInfo, but the result is returned and the caller assigns it; for
    ''' example, "" plus "Spindle" gives "Spindle".
    ''' </summary>
    Private Function AddInfo(ByRef oldvalue As String, ByVal addvalue As String) As String
        If addvalue = "" Then Return oldvalue
        If oldvalue = "" Then
            Return addvalue
        Else
            Return oldvalue + ", " + addvalue
        End If
    End Function

    Private Function VarInfo(ByVal value As String) As String
        ' A variable of "0" means none and shows as empty; any other value v shows as "#v", so "5"
        ' gives "#5".
        Return IIf(value = "0", "", "#" + value)
    End Function

    ''' <summary>
    ''' Looks the button code up in the plugin's button descriptions. When no entry matches, it
    ''' returns "Btn" + code, so an unknown 123 gives "Btn123". Callers pass only codes that have
    ''' already parsed as integers.
    ''' </summary>
    Private Function ButtonDesc(ByVal value As String) As String
        Dim index As Integer = Convert.ToInt32(value)
        For Each fp As Plugininterface.Entry.Functionproperties In PluginMain.buttdesc
            If fp.functioncode = index Then Return fp.functionname
        Next
        Return "Btn" + value
    End Function

    ''' <summary>
    ''' Same lookup over the LED descriptions, falling back to "LED" + code.
    ''' </summary>
    Private Function LEDDesc(ByVal value As String) As String
        Dim index As Integer = Convert.ToInt32(value)
        For Each fp As Plugininterface.Entry.Functionproperties In PluginMain.leddesc
            If fp.functioncode = index Then Return fp.functionname
        Next
        Return "LED" + value
    End Function

    ''' <summary>
    ''' Reports a function placed on a pin whose control direction differs from the one the function
    ''' needs; the message names the pin's actual direction.
    ''' </summary>
    Private Sub CheckIODir(ByVal iodir As DigitalPort.IO, ByVal reqdir As DigitalPort.IO, ByVal port As Integer, ByVal pin As Integer, ByVal desc As String)
        If iodir <> reqdir Then
            Dim iodirstr As String = IIf(iodir = DigitalPort.IO.Input, "input", "output")
            Console.WriteLine("Pinout: Invalid I/O pin for " + desc + ": port " + port.ToString + ", pin " + pin.ToString + " is " + iodirstr)
            AddProblem("Invalid I/O pin for " + desc + ": port " + port.ToString + ", pin " + pin.ToString + " is " + iodirstr)
        End If
    End Sub

    Private Sub ResetFnMonitor()
        Dim issue As String

        ' Default columns in the "Type,LED,Label|..." format that LoadFnMonitor parses; each "||"
        ' leaves a blank row that separates groups in the grid.
        issue = "I,38,X Limit -|I,39,Y Limit -|I,40,Z Limit -|I,41,A Limit -|I,42,B Limit -|I,43,C Limit -|I,36,E-Stop|O,50,M3 Spindle CW|I,35,Index||F,18,Idle|F,25,Reset|F,26,Hard limit||I,63,THC on|F,68,THC delay active"
        Ini.Write("FunctionMonitor", "Column1", issue)
        issue = "I,29,X Limit +|I,30,Y Limit +|I,31,Z Limit +|I,32,A Limit +|I,33,B Limit +|I,34,C Limit +|I,37,Probe|O,51,M4 Spindle CCW|I,214,Encoder A||F,21,Dwell|F,24,Probing|F,27,Limit override||I,64,THC up|F,233,Anti dive active"
        Ini.Write("FunctionMonitor", "Column2", issue)
        issue = "I,44,X Home|I,45,Y Home|I,46,Z Home|I,47,A Home|I,48,B Home|I,49,C Home|I,137,MPG A|O,52,M7 Mist|I,215,Encoder B||F,19,Run|F,23,Homing|F,213,Sync. thread||I,65,THC down|F,240,Anti dive enable"
        Ini.Write("FunctionMonitor", "Column3", issue)
        issue = "O,139,Enable X|O,140,Enable Y|O,141,Enable Z|O,142,Enable A|O,143,Enable B|O,144,Enable C|I,138,MPG B|O,53,M8 Flood|||F,20,Jog|F,217,Feed hold|||F,66,THC control enable|F,241,Anti down enable"
        Ini.Write("FunctionMonitor", "Column4", issue)
    End Sub


    ''' <summary>
    ''' The single switch between the foreign file and the live host profile; every profile read in
    ''' LoadSettings and SetPinInfo goes through it.
    ''' </summary>
    Private Function ReadKey(ByVal section As String, ByVal key As String, ByVal defaultvalue As String) As String
        If IsForeign Then
            Return ForeignProfile.ReadString(section, key, defaultvalue)
        Else
            Return UC.Readkey(section, key, defaultvalue)
        End If
    End Function

    Private Sub ResetFnProblems()
        FnProblems = ""
        ' The problems button stays enabled while either list still holds text.
        btnProblems.Enabled = ((FnProblems + Problems) <> "")
    End Sub

    Private Sub AddFnProblem(ByVal value As String)
        ' Any new entry enables the problems button; entries are CR LF terminated for display in
        ' ShowProblems.
        btnProblems.Enabled = True
        FnProblems = FnProblems + value + Chr(13) + Chr(10)
    End Sub

    Private Sub ResetProblems()
        Problems = ""
        btnProblems.Enabled = ((FnProblems + Problems) <> "")
    End Sub

    Private Sub AddProblem(ByVal value As String)
        btnProblems.Enabled = True
        Problems = Problems + value + Chr(13) + Chr(10)
    End Sub

    Private Sub teszt()
        Dim t As IniReader = New IniReader("")
        t.Filename = ""
        Dim a As String = t.ReadString("sect", "key", "def")
    End Sub
End Class
