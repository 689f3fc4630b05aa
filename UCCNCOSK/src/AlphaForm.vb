''' <summary>
''' Implements an on-screen keyboard dialog for the UCCNC plugin: a text box fed by a 14-by-4 grid
''' of CheckButton keys built at load time, plus a separate letter-mode key. Every key click goes
''' through btnClick, which decodes the button's Tag into column and row and then pastes the key
''' text, moves the caret or runs a function key. The fields CurrentKBLayout, LtrMode, CapsLock and
''' ExtFn decide what SelectLayout, ShowLayout, SetExtLayout and UpdateExtKbdText write onto the
''' keys, so any change to them must be followed by one of those refresh calls. Closing takes two
''' passes: the first is cancelled while a worker thread stops the plugin loop, and the second saves
''' the position and layout to Settings. Callers set the properties before showing the form and read
''' FormResult and InputText afterwards.
''' </summary>
Friend Class AlphaForm

    ' Os/kalkul. ablak belso valtozoi
    Private UC As Plugininterface.Entry ' UCCNC Main Interface
    Friend PluginMain As UCCNCplugin  ' Main Plugin Class
    ''' <summary>
    ''' Set only by Closeform; while False, FormClosing cancels the close and starts the shutdown
    ''' thread instead.
    ''' </summary>
    Private MustClose As Boolean = False  ' Bezaras jelzo
    ''' <summary>
    ''' Scale factor chosen once in Load; SetExtLayout and ResizeCtrlFont multiply base font sizes
    ''' by it, so later font changes match the already scaled form.
    ''' </summary>
    Friend ResizeMultiplier As Double = 1  ' Atmeretezesi szorzo
    Friend UltraLarge As Boolean = False ' Ultranagy gombok jelzo
    ''' <summary>
    ''' Keeps ResizeForm from being applied twice if Load runs again on the same instance, which
    ''' would compound the scaling.
    ''' </summary>
    Private Resized As Boolean = False  ' Forma meretezve a kepernyohoz jelzo
    ''' <summary>
    ''' Indexed (column, row): columns 0-9 are character keys, columns 10-13 are function and symbol
    ''' keys, rows 0-3 top to bottom.
    ''' </summary>
    Private Buttons(13, 3) As CheckButton  ' Billentyuk
    Private LtrModeBtn As CheckButton  ' ABC/abc gomb
    ''' <summary>
    ''' One comma-separated string of ten key labels per row, filled by SelectLayout and read by
    ''' ShowLayout.
    ''' </summary>
    Private KBLayout(3) As String ' Billentyutabla
    ''' <summary>
    ''' 0 = QWERTY, 1 = QWERTZ, 2 = AZERTY, 9 = the accented-letter table reached through letter
    ''' mode 2.
    ''' </summary>
    Private CurrentKBLayout As Integer = 0 ' Aktualis tabla
    ''' <summary>
    ''' The layout to return to when leaving layout 9; -1 means none has been stored yet.
    ''' </summary>
    Private LastKBLayout As Integer = -1 ' Elozo tabla
    Private ExtFn As Boolean = False ' Kiegeszito fn-k jelzo
    Private CapsLock As Boolean = True ' CapsLock jelzo
    ''' <summary>
    ''' 0 = normal, 1 = invert case for one key, 2 = accented and extra-symbol keys for one key, 3 =
    ''' invert case and flip CapsLock after the next key.
    ''' </summary>
    Private LtrMode As Integer = 0 ' Betu mod
    Private MDIMode As Boolean = False ' MDI mod jelzo
    Private PwdMode As Boolean = False ' Jelszo mod jelzo
    Private TitleStr As String = "" ' Cim string
    Private Transparent As Boolean = False ' Transzparencia
    Private PrevEnabled As Boolean = True  ' Prev Enabled

    ''' <summary>
    ''' Becomes True only in SaveAndClose, so ESC or the window close button leave FormResult False.
    ''' </summary>
    Private FinishedOK As Boolean = False ' Az utolso input helyes-e?

    Sub New(ByVal CallerPluginMain As UCCNCplugin)
        ' UC is copied from the plugin before InitializeComponent, so it is available to Load and
        ' to GetCurrentScreenBounds.
        UC = CallerPluginMain.UC
        PluginMain = CallerPluginMain
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Public Property InputText() As String
        Get
            Return tbInput.Text
        End Get
        Set(ByVal value As String)
            tbInput.Text = value
            ' Selecting the whole text means the first key pasted by InsertString replaces the
            ' preset value instead of appending to it.
            tbInput.SelectAll()
        End Set
    End Property

    Public ReadOnly Property FormResult() As Boolean
        Get
            Return FinishedOK
        End Get
    End Property

    Public Property EnablePrev() As Boolean
        Get
            Return PrevEnabled
        End Get
        Set(ByVal value As Boolean)
            PrevEnabled = value
        End Set
    End Property

    Public Property IsMDI() As Boolean
        Get
            Return MDIMode
        End Get
        Set(ByVal value As Boolean)
            MDIMode = value
        End Set
    End Property

    Public Property IsPassword() As Boolean
        Get
            Return PwdMode
        End Get
        Set(ByVal value As Boolean)
            PwdMode = value
        End Set
    End Property

    Public Property TitleText() As String
        Get
            Return TitleStr
        End Get
        Set(ByVal value As String)
            TitleStr = value
        End Set
    End Property

#Region "Form Load - Close"

    Private Sub AlphaForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Form betoltesenel meghivodik
        ' Szoveg allitasa
        Dim msg As String = "On-Screen Keyboard / Calculator - v" & PluginMain._verstr
        If TitleStr <> "" Then
            ' With a title set, the caption looks like "On-Screen Keyboard / Calculator - vX    --
            ' Title    --".
            msg = msg & "    --    " & TitleStr & "    --"
        End If
        Me.Text = msg

        ' Form poziciojanak igazitasa a monitor korlatok koze -------
        Dim screenbounds As Rectangle = GetCurrentScreenBounds()
        Dim UCWPos As System.Drawing.Point
        Dim UCWSize As System.Drawing.Size
        UC.Getmainwindowproperties(UCWPos, UCWSize)

        ' The saved position is stored relative to the UCCNC main window, so the keyboard follows
        ' that window; it is applied only if the resulting top-left corner lies on the screen that
        ' holds the main window.
        Dim newloc As Point = New Point(UCWPos.X + Settings.AlphaWindowPos.X, UCWPos.Y + Settings.AlphaWindowPos.Y)
        If screenbounds.Contains(newloc) Then Me.Location = newloc

        ' Kezdeti beallitasok --------
        CurrentKBLayout = Settings.KBLayout
        CapsLock = Settings.CapsLock
        UltraLarge = Settings.Ultralarge
        Transparent = Settings.Transparent
        If Transparent Then Me.Opacity = 0.75 Else Me.Opacity = 1

        ' Billentyu gombok felrakasa -----
        If Buttons(0, 0) Is Nothing Then
            For row As Integer = 0 To 3
                For col As Integer = 0 To 13
                    Dim Btn As New CheckButton
                    With Btn
                        .Font = New Font("Lucida Console", 14.25, FontStyle.Regular, GraphicsUnit.Point, CType(238, Byte))
                        If col < 10 Then
                            ' Rows are staggered by 20 px per row like a real keyboard; e.g. row
                            ' 3, column 9 sits at x = 14 + 60 + 540 = 614, y = 48 + 186 = 234.
                            .Location = New System.Drawing.Point(14 + row * 20 + col * 60, 48 + row * 62)
                        Else
                            ' The function columns are not staggered: column 10 starts at x = 94 +
                            ' 600 = 694, column 13 at 874.
                            .Location = New System.Drawing.Point(94 + col * 60, 48 + row * 62)
                        End If
                        .Size = New System.Drawing.Size(56, 56)
                        ' The Tag encodes the key as row*14 + col (0..55); btnClick reverses this
                        ' with Mod 14 and \ 14.
                        .Tag = row * 14 + col
                    End With
                    Buttons(col, row) = Btn
                    AddHandler Buttons(col, row).Click, AddressOf btnClick
                    Me.Controls.Add(Buttons(col, row))
                Next
            Next

            ' ABC/abc gomb
            Dim Btn2 As New CheckButton
            With Btn2
                .Font = New Font("Lucida Console", 14.25, FontStyle.Regular, GraphicsUnit.Point, CType(238, Byte))
                .Location = New System.Drawing.Point(14, 234)
                .Size = New System.Drawing.Size(56, 56)
                ' 56 lies outside the grid range, and in btnClick it decodes to column 0, row 4,
                ' so the letter-mode key goes to the function-key branch instead of the character
                ' branch.
                .Tag = 56 ' LTRMODEBTNID
                .Text = "abc"
            End With
            LtrModeBtn = Btn2
            AddHandler LtrModeBtn.Click, AddressOf btnClick
            Me.Controls.Add(LtrModeBtn)
        End If

        ' SetExtLayout runs before UpdateAllButtons because it also fills column 10-13 row 0 and
        ' the fonts, which UpdateExtKbdText does not touch.
        SetExtLayout()
        UpdateAllButtons()

        tbInput.UseSystemPasswordChar = PwdMode

        ' Example: a 900 px wide form on a 1920 px screen gives 1800 <= 1920, so the multiplier is
        ' 1.5 (2.0 with ultra large); on a 1400 px screen only the 1.5x test passes, giving 1.25
        ' or 1.5. Otherwise it stays at 1.
        If Not Resized Then
            Dim screenWidth As Integer = screenbounds.Width
            If Me.Width * 2 <= screenWidth Then
                ResizeMultiplier = IIf(UltraLarge, 2.0, 1.5)
            ElseIf Me.Width * 1.5 <= screenWidth Then
                ResizeMultiplier = IIf(UltraLarge, 1.5, 1.25)
            End If

            ' ResizeForm scales every control, including the letter-mode key, so it must run after
            ' all buttons have been added.
            If ResizeMultiplier > 1 Then ResizeForm(Me, ResizeMultiplier)
            Resized = True
        End If
    End Sub

    Private Sub AlphaForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Forma bezarasakor ele kuldott uzenetek
        If Not MustClose Then
            ' Ha meg nem kell bezarni, akkor a loopot bezarja, megvarja, amig lefut
            e.Cancel = True
            Dim T As System.Threading.Thread = New System.Threading.Thread(AddressOf Closeform)
            ' Copy the culture info to the new thread 
            T.CurrentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
            T.Start()

        Else
            ' Ablak bezarodik
            ' Elmentjuk a beallitasokat
            Dim screenbounds As Rectangle = GetCurrentScreenBounds()
            Dim UCWPos As System.Drawing.Point
            Dim UCWSize As System.Drawing.Size
            UC.Getmainwindowproperties(UCWPos, UCWSize)
            ' The position is saved only while the form's top-left corner is on the current
            ' screen, so a window dragged off that screen keeps the previous setting.
            If screenbounds.Contains(Me.Location) Then
                Dim newloc As Point = New Point(Me.Location.X - UCWPos.X, Me.Location.Y - UCWPos.Y)
                Settings.AlphaWindowPos = newloc
            End If
            ' Layout 9 is temporary and is never saved; in its place the layout it was entered
            ' from is stored, unless no layout was recorded.
            If CurrentKBLayout <> 9 Then Settings.KBLayout = CurrentKBLayout Else If LastKBLayout <> -1 Then Settings.KBLayout = LastKBLayout
        End If
    End Sub

    ''' <summary>
    ''' Runs on a separate thread. It stops the plugin loop, polls every 10 ms until the loop
    ''' reports it has finished, then closes again on the form's own thread with MustClose set, so
    ''' the settings branch of FormClosing runs.
    ''' </summary>
    Sub Closeform() ' Bezarja az ablakot
        PluginMain.LoopStop = True
        Do While PluginMain.LoopWorking
            System.Threading.Thread.Sleep(10)
        Loop
        MustClose = True
        ' Close must run on the UI thread, so BeginInvoke is used when a window handle exists; the
        ' second FormClosing then sees MustClose True.
        If Me.IsHandleCreated Then Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close)) Else Me.Close()
    End Sub

    Private Sub SaveAndClose()
        ' Adds the trimmed text to the history only if it is non-empty, not already present
        ' (compared after trimming), and history is enabled for this caller.
        Dim AddToPrevList As Boolean = True
        For Each item As String In Settings.PrevList
            If item.Trim = tbInput.Text.Trim Then AddToPrevList = False
        Next
        If tbInput.Text.Trim = "" Then AddToPrevList = False
        If AddToPrevList And PrevEnabled Then Settings.PrevList.Add(tbInput.Text.Trim)
        FinishedOK = True
        Me.Close()
    End Sub

    Private Sub AlphaForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Focus and selection are set in Shown because the text box cannot take focus reliably
        ' before the form is visible.
        tbInput.Focus()
        tbInput.SelectAll()
    End Sub

#End Region

#Region "Form Move"

    Public MoveForm As Boolean
    Public MoveForm_MousePosition As Point

    Public Sub MoveForm_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
        If e.Button = MouseButtons.Left Then
            MoveForm = True
            Me.Cursor = Cursors.NoMove2D
            ' The grab point is stored in form coordinates; MouseMove shifts the form by how far
            ' the cursor moved from it, so the same point stays under the cursor.
            MoveForm_MousePosition = e.Location
        End If
    End Sub

    Public Sub MoveForm_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove
        If (MoveForm) Then
            Me.Location = Me.Location + (e.Location - MoveForm_MousePosition)

        End If
    End Sub

    Public Sub MoveForm_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp
        If e.Button = MouseButtons.Left Then
            MoveForm = False
            Me.Cursor = Cursors.Default
        End If
    End Sub

#End Region


    Private Sub btnClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Gombnyomasok
        PluginMain.ButtonClick() ' Beep a click-re
        If TypeOf sender Is CheckButton Then
            Dim Btn As CheckButton = CType(sender, CheckButton) ' Checkbutton tipusvaltas
            Dim BtnId As Integer = CType(Btn.Tag, Integer)  ' Gomb ID
            Dim BtnCol As Integer = BtnId Mod 14 ' Oszlop
            Dim BtnRow As Integer = BtnId \ 14 ' Sor

            Dim str As String = "" ' szovegbeviteli string
            ' Only the ten character columns of rows 0-3 reach this branch; the function columns
            ' and the letter-mode key (row 4) go to the Else branch.
            If BtnCol < 10 And BtnRow < 4 Then
                Select Case BtnId
                    ' Tag 50 is row 3, column 8, the ◄─ key; 51 is the ─► key next to it. SendKeys
                    ' needs the text box focused to move its caret.
                    Case 50 ' Balra
                        tbInput.Focus()
                        SendKeys.Send("{LEFT}")
                    Case 51 ' Jobbra
                        tbInput.Focus()
                        SendKeys.Send("{RIGHT}")
                    Case Else
                        str = Buttons(BtnCol, BtnRow).Text
                        ' An ampersand is stored as "&&" in the key label, so it is turned back
                        ' into one character before pasting.
                        If str = "&&" Then str = "&" ' && -> &
                        InsertString(str)
                        ' A key from the accented table is a one-shot choice: the previous layout
                        ' is restored right after the character is inserted.
                        If CurrentKBLayout = 9 Then
                            CurrentKBLayout = LastKBLayout
                            SelectLayout()
                            ShowLayout()
                        End If
                End Select

                ' One-shot modes end after a character key; mode 3 also flips CapsLock, so the
                ' inverted case stays in effect, e.g. CapsLock True plus mode 3 leaves CapsLock
                ' False.
                If LtrMode > 0 Then
                    If LtrMode = 3 Then
                        CapsLock = Not CapsLock
                        Settings.CapsLock = CapsLock
                    End If
                    LtrMode = 0
                    UpdateAllButtons()
                End If
            Else
                ' In the settings page the function keys carry different meanings; every click
                ' there, including the blank keys, leaves the page again.
                If ExtFn Then
                    ' Ext Fn-k
                    Select Case BtnId
                        Case 13 ' Calc meghivasa
                            Dim CalcDlg As CalcForm = New CalcForm(PluginMain)
                            ' The calculator opens at "0" and its Set key is disabled, and its
                            ' result is pasted at the caret only if the calculator closed with a
                            ' valid result.
                            CalcDlg.InputText = "0"
                            CalcDlg.EnableSet(False)
                            CalcDlg.ShowDialog()
                            If CalcDlg.FormResult Then
                                InsertString(CalcDlg.Result.ToString)
                            End If
                        ' Tags 24-26 are row 1, columns 10-12; each picks a layout and relabels
                        ' the character keys at once.
                        Case 24 ' qwerty
                            CurrentKBLayout = 0
                            SelectLayout()
                            ShowLayout()
                        Case 25 ' qwertz
                            CurrentKBLayout = 1
                            SelectLayout()
                            ShowLayout()
                        Case 26 ' azerty
                            CurrentKBLayout = 2
                            SelectLayout()
                            ShowLayout()
                        Case 38 ' CapsLock
                            CapsLock = Not CapsLock
                            Settings.CapsLock = CapsLock
                            UpdateAllButtons()
                        Case 39 ' Transparens
                            Transparent = Not Transparent
                            If Transparent Then Me.Opacity = 0.75 Else Me.Opacity = 1
                            Settings.Transparent = Transparent
                        ' Only the setting and flag change here; the size is recalculated in Load
                        ' only while the form has not been resized yet.
                        Case 40 ' Ultra large
                            UltraLarge = Not UltraLarge
                            Settings.Ultralarge = UltraLarge
                        Case 41 ' Click
                            ' ButtonClick is called again after the toggle, so it runs under the
                            ' new setting.
                            Settings.Click = Not Settings.Click
                            PluginMain.ButtonClick()
                        Case 52 ' CLR All
                            tbInput.Text = ""
                        Case 53 ' Clear Prev list
                            Settings.PrevList.Clear()
                        Case 54 ' Blank
                        Case 55 ' Blank
                        ' Tag 56 is the letter-mode key, which does nothing in this page except
                        ' leave it.
                        Case 56 ' Blank
                    End Select
                    ExtFn = False
                    SetExtLayout()
                Else

                    Select Case BtnId
                        Case 10 ' Set
                            ' The settings page can be opened only while no letter mode is active,
                            ' because SetExtLayout would otherwise overwrite the one-shot symbol
                            ' keys.
                            If LtrMode = 0 Then
                                ExtFn = True
                                SetExtLayout()
                            End If
                        Case 11 ' Prev
                            Dim prevform As SelectPrev = New SelectPrev()
                            prevform.MainForm = Me
                            For Each prevstr As String In Settings.PrevList
                                prevform.lbPrevList.Items.Add(prevstr)
                            Next
                            prevform.ShowDialog()
                            ' An empty ReturnString leaves the text unchanged; a choice made with
                            ' Enter in the list also accepts the input at once.
                            If prevform.ReturnString <> "" Then
                                tbInput.Text = prevform.ReturnString
                                If prevform.EnterSelected Then
                                    SaveAndClose()
                                End If
                            End If
                        Case 12 ' ESC
                            Me.Close()
                        ' Tag 13 is the ◄ key in row 0; it deletes through the text box's own
                        ' Backspace handling.
                        Case 13 ' BACKSPACE
                            tbInput.Focus()
                            SendKeys.Send("{BACKSPACE}")
                        ' Tags 52 and 55 are row 3, columns 10 and 13, labelled Space and Enter by
                        ' SetExtKbdLayout.
                        Case 52 ' Space
                            InsertString(" ")
                        Case 55 ' Enter
                            SaveAndClose()
                        Case 56 ' ABC / abc
                            If Not ExtFn Then LtrModeBtnHandler()
                        Case Else
                            ' Covers the symbol keys of rows 1-3 in columns 10-13, including "&&",
                            ' which is pasted as a single "&".
                            InsertString(Buttons(BtnCol, BtnRow).Text.Replace("&&", "&"))
                            If LtrMode > 0 Then
                                If LtrMode = 3 Then
                                    CapsLock = Not CapsLock
                                    Settings.CapsLock = CapsLock
                                End If
                                LtrMode = 0
                                UpdateAllButtons()
                            End If
                    End Select
                End If
            End If
        Else
            MsgBox("CheckButton ???")
        End If

        ' Focus goes back to the text box after every click so that the keyboard keys of the PC
        ' keep typing into it.
        tbInput.Focus()
    End Sub

    ''' <summary>
    ''' Order matters: the layout strings must be loaded by SelectLayout before ShowLayout splits
    ''' them onto the keys.
    ''' </summary>
    Private Sub UpdateAllButtons()
        UpdateLtrModeBtnText()
        SelectLayout()
        ShowLayout()
        UpdateExtKbdText()
    End Sub


#Region "Virtuális Billentyűk"
    Private Sub LtrModeBtnHandler()
        If MDIMode Then ' MDI mod
            ' MDI mod csak fix caps lock (ABCD + @$*)
            LtrMode = If(LtrMode = 0, 2, 0)
        Else ' mindig a LtrMode varialasa
            LtrMode = LtrMode + 1
            If LtrMode > 3 Then LtrMode = 0
        End If
        ' LtrMode szerint valtozik a gomb
        If LtrMode = 2 Then
            ' Alt graf valasztasanal lementi, hogy melyik billentyuzetrol valt ez a gomb
            LastKBLayout = CurrentKBLayout
            ' Switching to the accented table happens only in mode 2; leaving mode 2 returns to
            ' the stored layout.
            CurrentKBLayout = 9
        Else
            If CurrentKBLayout = 9 Then CurrentKBLayout = LastKBLayout
        End If
        UpdateAllButtons()
    End Sub

    Private Sub UpdateLtrModeBtnText()
        ' Abc / Abc /abc / ABC gomb feliratainak beallitasa
        Dim LtrModeStr() As String
        ' The labels show the case each mode will produce, so they swap when capitals are already
        ' on, e.g. mode 1 with CapsLock reads "aBC".
        If MDIMode Or CapsLock Then
            LtrModeStr = New String() {"ABC", "aBC", "@$!", "abc"}
        Else
            LtrModeStr = New String() {"abc", "Abc", "@$!", "ABC"}
        End If
        LtrModeBtn.Text = LtrModeStr(LtrMode)
        LtrModeBtn.Checked = (LtrMode > 0) ' megnyomottat rajzol a vege resze
    End Sub

    Private Sub InsertString(ByVal str As String)
        ' String becsatolasa
        tbInput.Focus()
        ' Paste replaces the current selection or inserts at the caret, so text typed into the
        ' middle of the field keeps its position.
        tbInput.Paste(str)
    End Sub

    Private Sub SelectLayout()
        ' Aktualis kivalasztott tabla betoltese a string tombbe
        Select Case CurrentKBLayout
            Case 0 ' QWERTY
                KBLayout(0) = "1,2,3,4,5,6,7,8,9,0"
                KBLayout(1) = "Q,W,E,R,T,Y,U,I,O,P"
                KBLayout(2) = "A,S,D,F,G,H,J,K,L,?"
                KBLayout(3) = "Z,X,C,V,B,N,M,.,◄─,─►"
            Case 1 ' QWERTZ
                KBLayout(0) = "0,1,2,3,4,5,6,7,8,9"
                KBLayout(1) = "Q,W,E,R,T,Z,U,I,O,P"
                KBLayout(2) = "A,S,D,F,G,H,J,K,L,?"
                KBLayout(3) = "Y,X,C,V,B,N,M,.,◄─,─►"
            Case 2 ' AZERTY
                KBLayout(0) = "1,2,3,4,5,6,7,8,9,0"
                KBLayout(1) = "A,Z,E,R,T,Y,U,I,O,P"
                KBLayout(2) = "Q,S,D,F,G,H,J,K,L,M"
                KBLayout(3) = "W,X,C,V,B,N,?,.,◄─,─►"
            Case 9 ' Alt-Gr
                KBLayout(0) = "Á,É,Í,Ó,Ö,Ő,Ú,Ü,Ű,Ä"
                KBLayout(1) = "á,é,í,ó,ö,ő,ú,ü,ű,ä"
                ' This row splits into ten empty labels, so ShowLayout disables all of its keys.
                KBLayout(2) = ",,,,,,,,,"
                ' Empty entries between ß and the arrows disable those four keys; the arrow keys
                ' keep working in this table.
                KBLayout(3) = "€,Đ,Ł,ß,,,,,◄─,─►"
        End Select
    End Sub

    Private Sub ShowLayout()
        ' Billentyuk feliratainak beallitasa
        Dim UpCase As Boolean = False
        ' Layout 9 keeps its mixed case as written; for the others upper case comes from CapsLock
        ' or MDI and is inverted by modes 1 and 3, e.g. CapsLock with mode 1 gives lower case.
        If CurrentKBLayout < 9 Then
            If CapsLock Or MDIMode Then UpCase = True
            If LtrMode = 1 Or LtrMode = 3 Then UpCase = Not UpCase
        End If

        For row As Integer = 0 To 3
            Dim RowString As String = KBLayout(row)
            Dim Chars() As String
            If CurrentKBLayout < 9 Then
                If UpCase Then
                    RowString = RowString.ToUpper
                Else
                    RowString = RowString.ToLower
                End If
            End If
            ' Every layout string must split into exactly ten entries, one per character column,
            ' or indexing Chars fails.
            Chars = RowString.Split(","c)
            For col As Integer = 0 To 9
                Buttons(col, row).Text = Chars(col)
                Buttons(col, row).Enabled = (Chars(col) <> "")
            Next
        Next
    End Sub

    Private Sub SetExtLayout()
        ' SET-PREV-ESC-NUM gomb matrix
        Dim KLayout(3) As String
        ' Row 0 keeps only Set and Insrt Calc; the other rows hold settings whose checked state
        ' mirrors the current flags.
        If ExtFn Then
            KLayout(0) = "Set,,,Insrt Calc"
            KLayout(1) = "QWERTY,QWERTZ,AZERTY,"
            KLayout(2) = "CAPS LOCK,Transprnt,Ultra Large,Click"
            KLayout(3) = "CLR All,CLR Prev List,,"
            ResizeCtrlFont(Buttons(13, 0), 9.75, ResizeMultiplier)
            ResizeCtrlFont(Buttons(10, 2), 12, ResizeMultiplier)
            ResizeCtrlFont(Buttons(11, 2), 9.75, ResizeMultiplier)
            ResizeCtrlFont(Buttons(12, 2), 9.75, ResizeMultiplier)
            ResizeCtrlFont(Buttons(13, 2), 9.75, ResizeMultiplier)

            ResizeCtrlFont(Buttons(10, 3), 14.25, ResizeMultiplier)
            ResizeCtrlFont(Buttons(11, 3), 12, ResizeMultiplier)
            ResizeCtrlFont(Buttons(13, 3), 14.25, ResizeMultiplier)

            ' Removing Accept/Cancel stops the Enter and Esc keys of the PC from pressing the
            ' settings keys that now sit in those places.
            Me.AcceptButton = Nothing
            Me.CancelButton = Nothing

            Buttons(10, 0).Checked = True
            Select Case CurrentKBLayout
                Case 0
                    Buttons(10, 1).Checked = True
                Case 1
                    Buttons(11, 1).Checked = True
                Case 2
                    Buttons(12, 1).Checked = True
            End Select
            Buttons(10, 2).Checked = CapsLock
            Buttons(11, 2).Checked = Transparent
            Buttons(12, 2).Checked = UltraLarge
            Buttons(13, 2).Checked = Settings.Click
        Else
            ' With history disabled the Prev key has an empty label and is therefore disabled.
            If PrevEnabled Then
                KLayout(0) = "Set,Prev ▼,ESC,◄"
            Else
                KLayout(0) = "Set,,ESC,◄"
            End If
            SetExtKbdLayout(KLayout)
            ResizeCtrlFont(Buttons(11, 0), 12, ResizeMultiplier)
            ResizeCtrlFont(Buttons(13, 0), 14.25, ResizeMultiplier)

            ResizeCtrlFont(Buttons(10, 2), 14.25, ResizeMultiplier)
            ResizeCtrlFont(Buttons(11, 2), 14.25, ResizeMultiplier)
            ResizeCtrlFont(Buttons(12, 2), 14.25, ResizeMultiplier)
            ResizeCtrlFont(Buttons(13, 2), 14.25, ResizeMultiplier)

            ResizeCtrlFont(Buttons(10, 3), 9.75, ResizeMultiplier)
            ResizeCtrlFont(Buttons(11, 3), 14.25, ResizeMultiplier)
            ResizeCtrlFont(Buttons(13, 3), 9.75, ResizeMultiplier)

            ' In normal mode the Enter key of the PC presses the on-screen Enter (row 3, column
            ' 13) and Esc presses the ESC key (row 0, column 12).
            Me.AcceptButton = Buttons(13, 3)
            Me.CancelButton = Buttons(12, 0)

            Buttons(10, 0).Checked = False
            Buttons(11, 0).Checked = False
            Buttons(10, 1).Checked = False
            Buttons(11, 1).Checked = False
            Buttons(12, 1).Checked = False
            Buttons(10, 2).Checked = False
            Buttons(11, 2).Checked = False
            Buttons(12, 2).Checked = False
            Buttons(13, 2).Checked = False
        End If

        ' In normal mode rows 1-3 were filled by SetExtKbdLayout; each row string must split into
        ' four entries.
        For row As Integer = 0 To 3 ' sorok feltoltese
            Dim RowString As String = KLayout(row)
            Dim Chars() As String
            Chars = RowString.Split(","c)
            For col As Integer = 0 To 3 ' oszlopok
                Buttons(10 + col, row).Text = Chars(col)
                Buttons(10 + col, row).Enabled = (Chars(col) <> "")
            Next
        Next
        ' CAPS LOCK is disabled in the settings page under MDI mode, where upper case is forced
        ' anyway.
        Buttons(10, 2).Enabled = ((Not (ExtFn And MDIMode)))
    End Sub

    Private Sub UpdateExtKbdText()
        ' Only in normal mode; rows 1-3 are relabelled so that letter mode 2 swaps in the extra
        ' symbols, and row 0 keeps what SetExtLayout set.
        If Not ExtFn Then
            Dim KLayout(3) As String
            SetExtKbdLayout(KLayout)
            For row As Integer = 1 To 3 ' sorok feltoltese
                Dim RowString As String = KLayout(row)
                Dim Chars() As String
                Chars = RowString.Split(","c)
                For col As Integer = 0 To 3 ' oszlopok
                    Buttons(10 + col, row).Text = Chars(col)
                    Buttons(10 + col, row).Enabled = (Chars(col) <> "")
                Next
            Next
        End If
    End Sub

    Private Sub SetExtKbdLayout(ByVal LayoutArr() As String)
        ' Kiegeszito billentyuk tabla elkeszitese
        If LtrMode = 2 Then
            LayoutArr(1) = "!,@,%,&&"
            LayoutArr(2) = "$,;,(,)"
            LayoutArr(3) = "Space,_,?,Enter"
        Else
            LayoutArr(1) = "*,/,+,-"
            LayoutArr(2) = "[,],{,}"
            LayoutArr(3) = "Space,=,#,Enter"
        End If
    End Sub
#End Region

#Region "Form Resizing"
    Private Sub ResizeCtrlFont(ByRef ctrl As Control, ByVal NewSize As Single, ByVal multi As Double)
        ' Kontrol fontjanak allitasa
        ctrl.Font = New Font(ctrl.Font.Name, NewSize * multi, ctrl.Font.Style, ctrl.Font.Unit)
    End Sub

    Friend Sub ResizeForm(ByRef myForm As Form, ByVal multi As Double)
        ' Athelyezi a kontrollokat es modositja a meretet es fontot
        myForm.ClientSize = New System.Drawing.Size(myForm.ClientSize.Width * multi, myForm.ClientSize.Height * multi)
        For Each ctrl As Control In myForm.Controls
            ctrl.Location = New System.Drawing.Size(ctrl.Location.X * multi, ctrl.Location.Y * multi)
            ctrl.Size = New System.Drawing.Size(ctrl.Size.Width * multi, ctrl.Size.Height * multi)
            ctrl.Font = New Font(ctrl.Font.Name, ctrl.Font.Size * multi, ctrl.Font.Style, ctrl.Font.Unit)
        Next
    End Sub
#End Region


    Friend Function GetCurrentScreenBounds() As Rectangle
        ' Get Current screen
        Dim UCWPos As System.Drawing.Point
        Dim UCWSize As System.Drawing.Size
        UC.Getmainwindowproperties(UCWPos, UCWSize)
        ' Uses the centre of the UCCNC main window, e.g. position (1920, 0) with size 1280x1024
        ' gives (2560, 512).
        Dim x As Integer = CInt(UCWPos.X + UCWSize.Width / 2)
        Dim y As Integer = CInt(UCWPos.Y + UCWSize.Height / 2)
        Dim curScreen As Screen = Nothing
        For Each s As Screen In Screen.AllScreens
            If s.Bounds.Contains(x, y) Then
                curScreen = s
            End If
        Next
        ' If no screen contains that centre, such as when the window is mostly off-screen, the
        ' primary screen's bounds are used.
        If curScreen IsNot Nothing Then Return curScreen.Bounds Else Return System.Windows.Forms.Screen.PrimaryScreen.Bounds
    End Function


End Class
