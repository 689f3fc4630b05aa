Imports System.Runtime.InteropServices

Class SmallViewForm
    Inherits System.Windows.Forms.Form

    Private UC As Plugininterface.Entry
    Public Callback As CloseCallback
    Public Ready As Boolean = False

    Private Const spc As Integer = 12   ' horizontal spacing between LEDs
    Private Const frame As Integer = 3  ' margin at the panel edges
    Private btnMenu As Button
    Private LEDs As Integer = 85        ' number of LEDs on one side, first may be dummy
    Private AllLEDs As New List(Of LED) ' list of classes to store LEDs
    Private Ini As New IniReader(Application.StartupPath & "\Plugins\Pinout.ini")

    ' Imports used to move the small form around the main form
    <DllImport("user32.dll")> _
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function
    <DllImport("user32.dll")> _
    Private Shared Function ReleaseCapture() As Boolean
    End Function
    Public Const WM_NCLBUTTONDOWN As Integer = &HA1 ' part of moving the form
    Public Const HT_CAPTION As Integer = &H2  ' part of moving the form
    '------------------------------------------------------------------------------

    Public Delegate Sub CloseCallback()

    Public Enum LEDcolor As Integer
        Red = 0
        Green = 1
        Orange = 2
    End Enum

    Public Sub New(ByVal CallerPluginMain As UCCNCplugin)
        MyBase.New()
        UC = CallerPluginMain.UC
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Call this before the form loads, because Load sizes the strip from LEDs and lays out
    ''' AllLEDs.
    ''' </summary>
    Public Sub AddLEDs(ByVal LEDlist As List(Of newLED))
        ' build a list of leds as class structures
        LEDs = 0
        For Each newone As newLED In LEDlist
            Dim newled As New LED(UC)
            newled.LEDno = newone.LEDno
            newled.Text = newone.Text
            newled.TTip = newone.TTip
            newled.LEDcolor = newone.LEDcolor
            AllLEDs.Add(newled)
            LEDs += 1
        Next
    End Sub

    ''' <summary>
    ''' Call this only after Load has built the picture boxes. Before that, pBox is Nothing for
    ''' every LED.
    ''' </summary>
    Public Sub UpdateLEDs()
        ' check all LEDs for state change
        For Each newled As LED In AllLEDs
            newled.Update()
        Next
    End Sub

    Private Sub SmallViewForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Visible = False
        ' The width reserves one 12 px slot per entry, dummies included, then the 8 px last light,
        ' a gap, a margin, the 22 px button, a margin and 2 px. For 3 entries: 3 + 2*12 + 8 + 12 +
        ' 3 + 22 + 3 + 2 = 77. With 0 entries it still gives 41.
        Me.Size = New Size((frame + (LEDs - 1) * spc + 8 + spc + frame + 22 + frame + 2), 24)
        Me.Location = New Point(20, 0)

        'Read location from ini to open plugin in the same location:
        Dim Location() As String = Ini.ReadString("SmallView", "WindowPos", Me.Location.X.ToString & "," & Me.Location.Y.ToString).Split(","c)
        ' WindowPos must hold "x,y" as two integers. Convert.ToInt32 throws on anything else.
        Dim NewLocation As New System.Drawing.Point(Convert.ToInt32(Location(0)), Convert.ToInt32(Location(1)))
        Dim screenRect As System.Drawing.Rectangle = Screen.PrimaryScreen.WorkingArea
        ' if ini location is on the screen then set location there
        If (screenRect.Contains(NewLocation)) Then Me.Location = NewLocation

        ' draw all LEDs in the smallview panel
        Dim r As Integer = 0
        For Each newled As LED In AllLEDs
            ' ignore dummy leds for small view
            If newled.LEDno >= 0 Then AddLED(r, newled)
            ' The slot index grows for dummy entries too, so a dummy leaves an empty gap and every
            ' light keeps the position its list index gives it. This matches the width sum above.
            r += 1
        Next

        ' add button
        btnMenu = New System.Windows.Forms.Button()
        With btnMenu
            .Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
            ' The button's right edge sits 2 px plus the frame margin inside the form.
            .Location = New System.Drawing.Point(Me.Size.Width - 2 - frame - 22, 3)
            .Name = "Button1"
            .Size = New System.Drawing.Size(22, 16)
            .TabIndex = 0
            .Text = " M"
            .UseVisualStyleBackColor = True
        End With
        AddHandler btnMenu.Click, AddressOf btnMenu_Click
        Me.Panel1.Controls.Add(btnMenu)

        ' set opacity from ini
        Dim TransValue As Double = Convert.ToDouble(Ini.ReadString("SmallView", "Opacity", "1"))
        ' A value of 0 or less, or above 1, is ignored and the form keeps its default opacity.
        If TransValue > 0 And TransValue <= 1 Then Me.Opacity = TransValue

        ' set background from ini
        Dim DarkTheme As Boolean = Convert.ToBoolean(Ini.ReadString("SmallView", "DarkTheme", "False"))
        If DarkTheme Then
            Me.Panel1.BackColor = SystemColors.ControlDark
        Else
            Me.Panel1.BackColor = SystemColors.Control
        End If

        ' set other menu checks
        SetMenuChecks()
        ' set form on top of others
        Me.TopMost = True

        Me.Visible = True
    End Sub

    Private Sub SmallViewForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' we need this so the main plugin can tell ini rites at end
        ' and not at every LocationChanged
        Ready = True
    End Sub

    ''' <summary>
    ''' This runs on every close path, so settings are saved even when the form is not closed from
    ''' its menu.
    ''' </summary>
    Private Sub SmallViewForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Ini.Write("SmallView", "WindowPos", Me.Location.X.ToString & "," & Me.Location.Y.ToString)
        Ini.Write("SmallView", "Opacity", Me.Opacity.ToString)
        ' The theme is saved as a boolean by comparing with ControlDark, the same colour Load and
        ' BackDark set.
        Ini.Write("SmallView", "DarkTheme", (Me.Panel1.BackColor = SystemColors.ControlDark).ToString)
    End Sub

#Region "Add LED classes and LEDs to the panel"
    Private Sub AddLED(ByVal posx As Integer, ByRef newledclass As LED)
        ' Creates a "led" from the PictureBox and another label. Also adds tooltip.

        Dim newlabel As Label

        ' first the picturebox
        newledclass.pBox = New PictureBox
        With newledclass.pBox
            .Size = New Size(8, 8)
            .Location = New Point(frame + spc * posx, 3)
            .BorderStyle = BorderStyle.None
        End With
        newledclass.SetLED()

        ' The tooltip is attached to the light only, not to its text label.
        ttLED.SetToolTip(newledclass.pBox, newledclass.TTip)
        Panel1.Controls.Add(newledclass.pBox)

        ' secondly the label with the text of the LED
        newlabel = New Label
        With newlabel
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            .Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
            ' The 14 px label starts 2 px left of the 8 px light and sits just below it.
            .Location = New System.Drawing.Point(frame + spc * posx - 2, frame + 9)
            .Size = New System.Drawing.Size(14, 9)
            .TabIndex = 0
            .Text = newledclass.Text
        End With
        Panel1.Controls.Add(newlabel)
    End Sub

    Private Class LED
        Public pBox As PictureBox
        Private _onImage As Image
        Public LEDno As Integer
        Public Text As String
        Public TTip As String
        Public LEDcolor As LEDcolor

        Private UC As Plugininterface.Entry

        Public Sub New(ByVal CallerUC As Plugininterface.Entry)
            UC = CallerUC
        End Sub

        Private _state As Boolean = False
        Public Property State As Boolean 'On/Off
            Get
                Return _state
            End Get
            Set(value As Boolean)
                ' The image is swapped only on a change, so frequent polling does not reassign it
                ' every time.
                If value <> _state Then
                    _state = value
                    If _state = True Then
                        pBox.Image = _onImage
                    Else
                        pBox.Image = My.Resources.smallLEDOff
                    End If
                End If
            End Set
        End Property


        ''' <summary>
        ''' If the colour is not one of the three, _onImage stays Nothing and the on state shows no
        ''' image.
        ''' </summary>
        Public Sub SetLED()
            Select Case LEDcolor
                Case LEDcolor.Red
                    _onImage = My.Resources.smallLEDRed
                Case LEDcolor.Green
                    _onImage = My.Resources.smallLEDGreen
                Case LEDcolor.Orange
                    _onImage = My.Resources.smallLEDOrange
            End Select

            ' Start from the opposite of the real state so that Update always sees a change and
            ' sets the first image. Otherwise pBox would stay blank while the signal is off.
            _state = Not UC.GetLED(LEDno)
            Update()
        End Sub

        Public Sub Update()
            ' Only entries with LEDno >= 0 get a pBox in AddLED, so this guard keeps dummies from
            ' touching a picture box that doesn't exist.
            If LEDno >= 0 Then State = UC.GetLED(LEDno)
        End Sub

    End Class

    ''' <summary>
    ''' A negative LEDno marks a dummy. It takes a slot but shows no light and is never polled.
    ''' </summary>
    Public Class newLED
        ' Parameters for creating a new LED:
        Public LEDno As Integer
        Public Text As String
        Public LEDcolor As LEDcolor
        Public TTip As String
    End Class

#End Region

    Private Sub btnMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' show context menu when dropdown menu is clicked
        Dim p As Point = Me.PointToScreen(btnMenu.Location)
        ' The menu's right edge lines up with the button's right edge, just below the button.
        Dim nuGlobal As New Point(p.X + btnMenu.Size.Width - cmsMenu.Size.Width, p.Y + btnMenu.Height)
        SetMenuChecks()
        cmsMenu.Show(nuGlobal)
    End Sub

#Region "Context menu events"
    Private Sub Opa100_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Opa100.Click
        Me.Opacity = 1
        SetMenuChecks()
    End Sub

    Private Sub Opa75_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Opa75.Click
        Me.Opacity = 0.75
        SetMenuChecks()
    End Sub

    Private Sub Opa50_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Opa50.Click
        Me.Opacity = 0.5
        SetMenuChecks()
    End Sub

    Private Sub BackNormal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackNormal.Click
        Panel1.BackColor = SystemColors.Control
        SetMenuChecks()
    End Sub

    Private Sub BackDark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackDark.Click
        Panel1.BackColor = SystemColors.ControlDark
        SetMenuChecks()
    End Sub
    Private Sub Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        ' Cleared before the callback, so the callback already sees the form as not ready.
        Ready = False
        If Callback IsNot Nothing Then Callback.Invoke()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opacity is matched exactly, so a value such as 0.8 from the ini leaves no item checked.
    ''' </summary>
    Private Sub SetMenuChecks()
        ' set opacity checks from running setting
        Select Case Me.Opacity
            Case 1
                Opa100.Checked = True
                Opa75.Checked = False
                Opa50.Checked = False
            Case 0.75
                Opa100.Checked = False
                Opa75.Checked = True
                Opa50.Checked = False
            Case 0.5
                Opa100.Checked = False
                Opa75.Checked = False
                Opa50.Checked = True
            Case Else
                Opa100.Checked = False
                Opa75.Checked = False
                Opa50.Checked = False
        End Select

        ' set background checks from running setting
        Select Case Me.Panel1.BackColor
            Case SystemColors.Control
                BackNormal.Checked = True
                BackDark.Checked = False
            Case SystemColors.ControlDark
                BackNormal.Checked = False
                BackDark.Checked = True
            Case Else
                BackNormal.Checked = False
                BackDark.Checked = False
        End Select

    End Sub
#End Region

    Private Sub MoveWindow_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MoveWindow.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            ' Releasing the mouse capture and posting a caption click lets Windows drag this
            ' borderless form as if its title bar was grabbed.
            ReleaseCapture()
            SendMessage(Me.Handle, WM_NCLBUTTONDOWN, HT_CAPTION, 0)
        End If
    End Sub

    Private Sub SmallViewForm_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        ' it is much easier and quicker to handle closing the Context menu
        ' here than in the main application
        cmsMenu.Close()
    End Sub
End Class
