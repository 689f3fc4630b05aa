<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Functions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnESC = New System.Windows.Forms.Button()
        Me.BtnFabs = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BtnFacos = New System.Windows.Forms.Button()
        Me.BtnFasin = New System.Windows.Forms.Button()
        Me.BtnFatan = New System.Windows.Forms.Button()
        Me.BtnFcosh = New System.Windows.Forms.Button()
        Me.BtnFexp = New System.Windows.Forms.Button()
        Me.BtnFfloor = New System.Windows.Forms.Button()
        Me.BtnFlog = New System.Windows.Forms.Button()
        Me.BtnFlog10 = New System.Windows.Forms.Button()
        Me.BtnFmin = New System.Windows.Forms.Button()
        Me.BtnFmax = New System.Windows.Forms.Button()
        Me.BtnFpow = New System.Windows.Forms.Button()
        Me.BtnFrnd = New System.Windows.Forms.Button()
        Me.BtnFsin = New System.Windows.Forms.Button()
        Me.BtnFsinh = New System.Windows.Forms.Button()
        Me.BtnFsqrt = New System.Windows.Forms.Button()
        Me.BtnFtan = New System.Windows.Forms.Button()
        Me.BtnFtanh = New System.Windows.Forms.Button()
        Me.BtnFpi = New System.Windows.Forms.Button()
        Me.BtnFe = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BtnFy = New System.Windows.Forms.Button()
        Me.BtnFz = New System.Windows.Forms.Button()
        Me.BtnFa = New System.Windows.Forms.Button()
        Me.BtnFb = New System.Windows.Forms.Button()
        Me.BtnFc = New System.Windows.Forms.Button()
        Me.BtnFmc = New System.Windows.Forms.Button()
        Me.BtnFmb = New System.Windows.Forms.Button()
        Me.BtnFma = New System.Windows.Forms.Button()
        Me.BtnFmz = New System.Windows.Forms.Button()
        Me.BtnFmy = New System.Windows.Forms.Button()
        Me.BtnFmx = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BtnFsc = New System.Windows.Forms.Button()
        Me.btnFsb = New System.Windows.Forms.Button()
        Me.BtnFsa = New System.Windows.Forms.Button()
        Me.BtnFsz = New System.Windows.Forms.Button()
        Me.BtnFsy = New System.Windows.Forms.Button()
        Me.BtnFsx = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.BtnFra = New System.Windows.Forms.Button()
        Me.BtnFry = New System.Windows.Forms.Button()
        Me.BtnFrx = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.BtnFpc = New System.Windows.Forms.Button()
        Me.BtnFpb = New System.Windows.Forms.Button()
        Me.BtnFpa = New System.Windows.Forms.Button()
        Me.BtnFpz = New System.Windows.Forms.Button()
        Me.BtnFpy = New System.Windows.Forms.Button()
        Me.BtnFpx = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.BtnFx = New System.Windows.Forms.Button()
        Me.BtnFFRO = New System.Windows.Forms.Button()
        Me.BtnFSRO = New System.Windows.Forms.Button()
        Me.BtnFJRO = New System.Windows.Forms.Button()
        Me.btnLoad = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnClr = New System.Windows.Forms.Button()
        Me.cbtnUltraLarge = New UCCNC_OSK.CheckButton()
        Me.cbtnUCase = New UCCNC_OSK.CheckButton()
        Me.SuspendLayout()
        '
        'btnESC
        '
        Me.btnESC.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnESC.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnESC.Location = New System.Drawing.Point(551, 374)
        Me.btnESC.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnESC.Name = "btnESC"
        Me.btnESC.Size = New System.Drawing.Size(56, 56)
        Me.btnESC.TabIndex = 53
        Me.btnESC.Text = "ESC"
        Me.btnESC.UseVisualStyleBackColor = True
        '
        'BtnFabs
        '
        Me.BtnFabs.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFabs.Location = New System.Drawing.Point(11, 25)
        Me.BtnFabs.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFabs.Name = "BtnFabs"
        Me.BtnFabs.Size = New System.Drawing.Size(56, 56)
        Me.BtnFabs.TabIndex = 0
        Me.BtnFabs.Text = "ABS"
        Me.BtnFabs.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(166, 13)
        Me.Label1.TabIndex = 54
        Me.Label1.Text = "Standard functions and constants"
        '
        'BtnFacos
        '
        Me.BtnFacos.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFacos.Location = New System.Drawing.Point(71, 25)
        Me.BtnFacos.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFacos.Name = "BtnFacos"
        Me.BtnFacos.Size = New System.Drawing.Size(56, 56)
        Me.BtnFacos.TabIndex = 1
        Me.BtnFacos.Text = "ACOS"
        Me.BtnFacos.UseVisualStyleBackColor = True
        '
        'BtnFasin
        '
        Me.BtnFasin.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFasin.Location = New System.Drawing.Point(131, 25)
        Me.BtnFasin.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFasin.Name = "BtnFasin"
        Me.BtnFasin.Size = New System.Drawing.Size(56, 56)
        Me.BtnFasin.TabIndex = 2
        Me.BtnFasin.Text = "ASIN"
        Me.BtnFasin.UseVisualStyleBackColor = True
        '
        'BtnFatan
        '
        Me.BtnFatan.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFatan.Location = New System.Drawing.Point(191, 25)
        Me.BtnFatan.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFatan.Name = "BtnFatan"
        Me.BtnFatan.Size = New System.Drawing.Size(56, 56)
        Me.BtnFatan.TabIndex = 3
        Me.BtnFatan.Text = "ATAN"
        Me.BtnFatan.UseVisualStyleBackColor = True
        '
        'BtnFcosh
        '
        Me.BtnFcosh.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFcosh.Location = New System.Drawing.Point(251, 25)
        Me.BtnFcosh.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFcosh.Name = "BtnFcosh"
        Me.BtnFcosh.Size = New System.Drawing.Size(56, 56)
        Me.BtnFcosh.TabIndex = 4
        Me.BtnFcosh.Text = "COSH"
        Me.BtnFcosh.UseVisualStyleBackColor = True
        '
        'BtnFexp
        '
        Me.BtnFexp.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFexp.Location = New System.Drawing.Point(311, 25)
        Me.BtnFexp.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFexp.Name = "BtnFexp"
        Me.BtnFexp.Size = New System.Drawing.Size(56, 56)
        Me.BtnFexp.TabIndex = 5
        Me.BtnFexp.Text = "EXP"
        Me.BtnFexp.UseVisualStyleBackColor = True
        '
        'BtnFfloor
        '
        Me.BtnFfloor.Font = New System.Drawing.Font("Lucida Console", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFfloor.Location = New System.Drawing.Point(371, 25)
        Me.BtnFfloor.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFfloor.Name = "BtnFfloor"
        Me.BtnFfloor.Size = New System.Drawing.Size(56, 56)
        Me.BtnFfloor.TabIndex = 6
        Me.BtnFfloor.Text = "FLOOR"
        Me.BtnFfloor.UseVisualStyleBackColor = True
        '
        'BtnFlog
        '
        Me.BtnFlog.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFlog.Location = New System.Drawing.Point(431, 25)
        Me.BtnFlog.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFlog.Name = "BtnFlog"
        Me.BtnFlog.Size = New System.Drawing.Size(56, 56)
        Me.BtnFlog.TabIndex = 7
        Me.BtnFlog.Text = "LOG"
        Me.BtnFlog.UseVisualStyleBackColor = True
        '
        'BtnFlog10
        '
        Me.BtnFlog10.Font = New System.Drawing.Font("Lucida Console", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFlog10.Location = New System.Drawing.Point(491, 25)
        Me.BtnFlog10.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFlog10.Name = "BtnFlog10"
        Me.BtnFlog10.Size = New System.Drawing.Size(56, 56)
        Me.BtnFlog10.TabIndex = 8
        Me.BtnFlog10.Text = "LOG10"
        Me.BtnFlog10.UseVisualStyleBackColor = True
        '
        'BtnFmin
        '
        Me.BtnFmin.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFmin.Location = New System.Drawing.Point(551, 25)
        Me.BtnFmin.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFmin.Name = "BtnFmin"
        Me.BtnFmin.Size = New System.Drawing.Size(56, 56)
        Me.BtnFmin.TabIndex = 9
        Me.BtnFmin.Text = "MIN"
        Me.BtnFmin.UseVisualStyleBackColor = True
        '
        'BtnFmax
        '
        Me.BtnFmax.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFmax.Location = New System.Drawing.Point(11, 87)
        Me.BtnFmax.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFmax.Name = "BtnFmax"
        Me.BtnFmax.Size = New System.Drawing.Size(56, 56)
        Me.BtnFmax.TabIndex = 10
        Me.BtnFmax.Text = "MAX"
        Me.BtnFmax.UseVisualStyleBackColor = True
        '
        'BtnFpow
        '
        Me.BtnFpow.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFpow.Location = New System.Drawing.Point(71, 87)
        Me.BtnFpow.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFpow.Name = "BtnFpow"
        Me.BtnFpow.Size = New System.Drawing.Size(56, 56)
        Me.BtnFpow.TabIndex = 11
        Me.BtnFpow.Text = "POW"
        Me.BtnFpow.UseVisualStyleBackColor = True
        '
        'BtnFrnd
        '
        Me.BtnFrnd.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFrnd.Location = New System.Drawing.Point(131, 87)
        Me.BtnFrnd.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFrnd.Name = "BtnFrnd"
        Me.BtnFrnd.Size = New System.Drawing.Size(56, 56)
        Me.BtnFrnd.TabIndex = 12
        Me.BtnFrnd.Text = "RND"
        Me.BtnFrnd.UseVisualStyleBackColor = True
        '
        'BtnFsin
        '
        Me.BtnFsin.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFsin.Location = New System.Drawing.Point(191, 87)
        Me.BtnFsin.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFsin.Name = "BtnFsin"
        Me.BtnFsin.Size = New System.Drawing.Size(56, 56)
        Me.BtnFsin.TabIndex = 13
        Me.BtnFsin.Text = "SIN"
        Me.BtnFsin.UseVisualStyleBackColor = True
        '
        'BtnFsinh
        '
        Me.BtnFsinh.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFsinh.Location = New System.Drawing.Point(251, 87)
        Me.BtnFsinh.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFsinh.Name = "BtnFsinh"
        Me.BtnFsinh.Size = New System.Drawing.Size(56, 56)
        Me.BtnFsinh.TabIndex = 14
        Me.BtnFsinh.Text = "SINH"
        Me.BtnFsinh.UseVisualStyleBackColor = True
        '
        'BtnFsqrt
        '
        Me.BtnFsqrt.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFsqrt.Location = New System.Drawing.Point(311, 87)
        Me.BtnFsqrt.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFsqrt.Name = "BtnFsqrt"
        Me.BtnFsqrt.Size = New System.Drawing.Size(56, 56)
        Me.BtnFsqrt.TabIndex = 15
        Me.BtnFsqrt.Text = "SQRT"
        Me.BtnFsqrt.UseVisualStyleBackColor = True
        '
        'BtnFtan
        '
        Me.BtnFtan.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFtan.Location = New System.Drawing.Point(371, 87)
        Me.BtnFtan.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFtan.Name = "BtnFtan"
        Me.BtnFtan.Size = New System.Drawing.Size(56, 56)
        Me.BtnFtan.TabIndex = 16
        Me.BtnFtan.Text = "TAN"
        Me.BtnFtan.UseVisualStyleBackColor = True
        '
        'BtnFtanh
        '
        Me.BtnFtanh.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFtanh.Location = New System.Drawing.Point(431, 87)
        Me.BtnFtanh.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFtanh.Name = "BtnFtanh"
        Me.BtnFtanh.Size = New System.Drawing.Size(56, 56)
        Me.BtnFtanh.TabIndex = 17
        Me.BtnFtanh.Text = "TANH"
        Me.BtnFtanh.UseVisualStyleBackColor = True
        '
        'BtnFpi
        '
        Me.BtnFpi.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFpi.Location = New System.Drawing.Point(491, 87)
        Me.BtnFpi.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFpi.Name = "BtnFpi"
        Me.BtnFpi.Size = New System.Drawing.Size(56, 56)
        Me.BtnFpi.TabIndex = 18
        Me.BtnFpi.Text = "PI"
        Me.BtnFpi.UseVisualStyleBackColor = True
        '
        'BtnFe
        '
        Me.BtnFe.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFe.Location = New System.Drawing.Point(551, 87)
        Me.BtnFe.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFe.Name = "BtnFe"
        Me.BtnFe.Size = New System.Drawing.Size(56, 56)
        Me.BtnFe.TabIndex = 19
        Me.BtnFe.Text = "E"
        Me.BtnFe.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 153)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(91, 13)
        Me.Label2.TabIndex = 55
        Me.Label2.Text = "Work coordinates"
        '
        'BtnFy
        '
        Me.BtnFy.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFy.Location = New System.Drawing.Point(71, 169)
        Me.BtnFy.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFy.Name = "BtnFy"
        Me.BtnFy.Size = New System.Drawing.Size(56, 56)
        Me.BtnFy.TabIndex = 21
        Me.BtnFy.Text = "Y"
        Me.BtnFy.UseVisualStyleBackColor = True
        '
        'BtnFz
        '
        Me.BtnFz.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFz.Location = New System.Drawing.Point(131, 169)
        Me.BtnFz.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFz.Name = "BtnFz"
        Me.BtnFz.Size = New System.Drawing.Size(56, 56)
        Me.BtnFz.TabIndex = 22
        Me.BtnFz.Text = "Z"
        Me.BtnFz.UseVisualStyleBackColor = True
        '
        'BtnFa
        '
        Me.BtnFa.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFa.Location = New System.Drawing.Point(11, 231)
        Me.BtnFa.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFa.Name = "BtnFa"
        Me.BtnFa.Size = New System.Drawing.Size(56, 56)
        Me.BtnFa.TabIndex = 23
        Me.BtnFa.Text = "A"
        Me.BtnFa.UseVisualStyleBackColor = True
        '
        'BtnFb
        '
        Me.BtnFb.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFb.Location = New System.Drawing.Point(71, 231)
        Me.BtnFb.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFb.Name = "BtnFb"
        Me.BtnFb.Size = New System.Drawing.Size(56, 56)
        Me.BtnFb.TabIndex = 24
        Me.BtnFb.Text = "B"
        Me.BtnFb.UseVisualStyleBackColor = True
        '
        'BtnFc
        '
        Me.BtnFc.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFc.Location = New System.Drawing.Point(131, 231)
        Me.BtnFc.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFc.Name = "BtnFc"
        Me.BtnFc.Size = New System.Drawing.Size(56, 56)
        Me.BtnFc.TabIndex = 25
        Me.BtnFc.Text = "C"
        Me.BtnFc.UseVisualStyleBackColor = True
        '
        'BtnFmc
        '
        Me.BtnFmc.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFmc.Location = New System.Drawing.Point(341, 231)
        Me.BtnFmc.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFmc.Name = "BtnFmc"
        Me.BtnFmc.Size = New System.Drawing.Size(56, 56)
        Me.BtnFmc.TabIndex = 31
        Me.BtnFmc.Text = "MC"
        Me.BtnFmc.UseVisualStyleBackColor = True
        '
        'BtnFmb
        '
        Me.BtnFmb.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFmb.Location = New System.Drawing.Point(281, 231)
        Me.BtnFmb.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFmb.Name = "BtnFmb"
        Me.BtnFmb.Size = New System.Drawing.Size(56, 56)
        Me.BtnFmb.TabIndex = 30
        Me.BtnFmb.Text = "MB"
        Me.BtnFmb.UseVisualStyleBackColor = True
        '
        'BtnFma
        '
        Me.BtnFma.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFma.Location = New System.Drawing.Point(221, 231)
        Me.BtnFma.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFma.Name = "BtnFma"
        Me.BtnFma.Size = New System.Drawing.Size(56, 56)
        Me.BtnFma.TabIndex = 29
        Me.BtnFma.Text = "MA"
        Me.BtnFma.UseVisualStyleBackColor = True
        '
        'BtnFmz
        '
        Me.BtnFmz.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFmz.Location = New System.Drawing.Point(341, 169)
        Me.BtnFmz.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFmz.Name = "BtnFmz"
        Me.BtnFmz.Size = New System.Drawing.Size(56, 56)
        Me.BtnFmz.TabIndex = 28
        Me.BtnFmz.Text = "MZ"
        Me.BtnFmz.UseVisualStyleBackColor = True
        '
        'BtnFmy
        '
        Me.BtnFmy.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFmy.Location = New System.Drawing.Point(281, 169)
        Me.BtnFmy.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFmy.Name = "BtnFmy"
        Me.BtnFmy.Size = New System.Drawing.Size(56, 56)
        Me.BtnFmy.TabIndex = 27
        Me.BtnFmy.Text = "MY"
        Me.BtnFmy.UseVisualStyleBackColor = True
        '
        'BtnFmx
        '
        Me.BtnFmx.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFmx.Location = New System.Drawing.Point(221, 169)
        Me.BtnFmx.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFmx.Name = "BtnFmx"
        Me.BtnFmx.Size = New System.Drawing.Size(56, 56)
        Me.BtnFmx.TabIndex = 26
        Me.BtnFmx.Text = "MX"
        Me.BtnFmx.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(222, 153)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(106, 13)
        Me.Label3.TabIndex = 56
        Me.Label3.Text = "Machine coordinates"
        '
        'BtnFsc
        '
        Me.BtnFsc.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFsc.Location = New System.Drawing.Point(341, 375)
        Me.BtnFsc.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFsc.Name = "BtnFsc"
        Me.BtnFsc.Size = New System.Drawing.Size(56, 56)
        Me.BtnFsc.TabIndex = 49
        Me.BtnFsc.Text = "SC"
        Me.BtnFsc.UseVisualStyleBackColor = True
        '
        'btnFsb
        '
        Me.btnFsb.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnFsb.Location = New System.Drawing.Point(281, 375)
        Me.btnFsb.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnFsb.Name = "btnFsb"
        Me.btnFsb.Size = New System.Drawing.Size(56, 56)
        Me.btnFsb.TabIndex = 48
        Me.btnFsb.Text = "SB"
        Me.btnFsb.UseVisualStyleBackColor = True
        '
        'BtnFsa
        '
        Me.BtnFsa.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFsa.Location = New System.Drawing.Point(221, 375)
        Me.BtnFsa.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFsa.Name = "BtnFsa"
        Me.BtnFsa.Size = New System.Drawing.Size(56, 56)
        Me.BtnFsa.TabIndex = 47
        Me.BtnFsa.Text = "SA"
        Me.BtnFsa.UseVisualStyleBackColor = True
        '
        'BtnFsz
        '
        Me.BtnFsz.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFsz.Location = New System.Drawing.Point(341, 313)
        Me.BtnFsz.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFsz.Name = "BtnFsz"
        Me.BtnFsz.Size = New System.Drawing.Size(56, 56)
        Me.BtnFsz.TabIndex = 46
        Me.BtnFsz.Text = "SZ"
        Me.BtnFsz.UseVisualStyleBackColor = True
        '
        'BtnFsy
        '
        Me.BtnFsy.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFsy.Location = New System.Drawing.Point(281, 313)
        Me.BtnFsy.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFsy.Name = "BtnFsy"
        Me.BtnFsy.Size = New System.Drawing.Size(56, 56)
        Me.BtnFsy.TabIndex = 45
        Me.BtnFsy.Text = "SY"
        Me.BtnFsy.UseVisualStyleBackColor = True
        '
        'BtnFsx
        '
        Me.BtnFsx.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFsx.Location = New System.Drawing.Point(221, 313)
        Me.BtnFsx.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFsx.Name = "BtnFsx"
        Me.BtnFsx.Size = New System.Drawing.Size(56, 56)
        Me.BtnFsx.TabIndex = 44
        Me.BtnFsx.Text = "SX"
        Me.BtnFsx.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(222, 297)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(112, 13)
        Me.Label4.TabIndex = 59
        Me.Label4.Text = "G51 Axis scale factors"
        '
        'BtnFra
        '
        Me.BtnFra.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFra.Location = New System.Drawing.Point(551, 169)
        Me.BtnFra.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFra.Name = "BtnFra"
        Me.BtnFra.Size = New System.Drawing.Size(56, 56)
        Me.BtnFra.TabIndex = 34
        Me.BtnFra.Text = "RA"
        Me.BtnFra.UseVisualStyleBackColor = True
        '
        'BtnFry
        '
        Me.BtnFry.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFry.Location = New System.Drawing.Point(491, 169)
        Me.BtnFry.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFry.Name = "BtnFry"
        Me.BtnFry.Size = New System.Drawing.Size(56, 56)
        Me.BtnFry.TabIndex = 33
        Me.BtnFry.Text = "RY"
        Me.BtnFry.UseVisualStyleBackColor = True
        '
        'BtnFrx
        '
        Me.BtnFrx.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFrx.Location = New System.Drawing.Point(431, 169)
        Me.BtnFrx.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFrx.Name = "BtnFrx"
        Me.BtnFrx.Size = New System.Drawing.Size(56, 56)
        Me.BtnFrx.TabIndex = 32
        Me.BtnFrx.Text = "RX"
        Me.BtnFrx.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(432, 153)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(154, 13)
        Me.Label5.TabIndex = 57
        Me.Label5.Text = "G68 Rotation, FRO, SRO, JRO"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(432, 297)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(40, 13)
        Me.Label6.TabIndex = 60
        Me.Label6.Text = "Control"
        '
        'BtnFpc
        '
        Me.BtnFpc.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFpc.Location = New System.Drawing.Point(131, 375)
        Me.BtnFpc.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFpc.Name = "BtnFpc"
        Me.BtnFpc.Size = New System.Drawing.Size(56, 56)
        Me.BtnFpc.TabIndex = 43
        Me.BtnFpc.Text = "PC"
        Me.BtnFpc.UseVisualStyleBackColor = True
        '
        'BtnFpb
        '
        Me.BtnFpb.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFpb.Location = New System.Drawing.Point(71, 375)
        Me.BtnFpb.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFpb.Name = "BtnFpb"
        Me.BtnFpb.Size = New System.Drawing.Size(56, 56)
        Me.BtnFpb.TabIndex = 42
        Me.BtnFpb.Text = "PB"
        Me.BtnFpb.UseVisualStyleBackColor = True
        '
        'BtnFpa
        '
        Me.BtnFpa.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFpa.Location = New System.Drawing.Point(11, 375)
        Me.BtnFpa.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFpa.Name = "BtnFpa"
        Me.BtnFpa.Size = New System.Drawing.Size(56, 56)
        Me.BtnFpa.TabIndex = 41
        Me.BtnFpa.Text = "PA"
        Me.BtnFpa.UseVisualStyleBackColor = True
        '
        'BtnFpz
        '
        Me.BtnFpz.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFpz.Location = New System.Drawing.Point(131, 313)
        Me.BtnFpz.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFpz.Name = "BtnFpz"
        Me.BtnFpz.Size = New System.Drawing.Size(56, 56)
        Me.BtnFpz.TabIndex = 40
        Me.BtnFpz.Text = "PZ"
        Me.BtnFpz.UseVisualStyleBackColor = True
        '
        'BtnFpy
        '
        Me.BtnFpy.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFpy.Location = New System.Drawing.Point(71, 313)
        Me.BtnFpy.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFpy.Name = "BtnFpy"
        Me.BtnFpy.Size = New System.Drawing.Size(56, 56)
        Me.BtnFpy.TabIndex = 39
        Me.BtnFpy.Text = "PY"
        Me.BtnFpy.UseVisualStyleBackColor = True
        '
        'BtnFpx
        '
        Me.BtnFpx.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFpx.Location = New System.Drawing.Point(11, 313)
        Me.BtnFpx.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFpx.Name = "BtnFpx"
        Me.BtnFpx.Size = New System.Drawing.Size(56, 56)
        Me.BtnFpx.TabIndex = 38
        Me.BtnFpx.Text = "PX"
        Me.BtnFpx.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 297)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(122, 13)
        Me.Label7.TabIndex = 58
        Me.Label7.Text = "G31 Probed coordinates"
        '
        'BtnFx
        '
        Me.BtnFx.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFx.Location = New System.Drawing.Point(11, 169)
        Me.BtnFx.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFx.Name = "BtnFx"
        Me.BtnFx.Size = New System.Drawing.Size(56, 56)
        Me.BtnFx.TabIndex = 20
        Me.BtnFx.Text = "X"
        Me.BtnFx.UseVisualStyleBackColor = True
        '
        'BtnFFRO
        '
        Me.BtnFFRO.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFFRO.Location = New System.Drawing.Point(431, 231)
        Me.BtnFFRO.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFFRO.Name = "BtnFFRO"
        Me.BtnFFRO.Size = New System.Drawing.Size(56, 56)
        Me.BtnFFRO.TabIndex = 35
        Me.BtnFFRO.Text = "FRO"
        Me.BtnFFRO.UseVisualStyleBackColor = True
        '
        'BtnFSRO
        '
        Me.BtnFSRO.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFSRO.Location = New System.Drawing.Point(491, 231)
        Me.BtnFSRO.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFSRO.Name = "BtnFSRO"
        Me.BtnFSRO.Size = New System.Drawing.Size(56, 56)
        Me.BtnFSRO.TabIndex = 36
        Me.BtnFSRO.Text = "SRO"
        Me.BtnFSRO.UseVisualStyleBackColor = True
        '
        'BtnFJRO
        '
        Me.BtnFJRO.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnFJRO.Location = New System.Drawing.Point(551, 231)
        Me.BtnFJRO.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnFJRO.Name = "BtnFJRO"
        Me.BtnFJRO.Size = New System.Drawing.Size(56, 56)
        Me.BtnFJRO.TabIndex = 37
        Me.BtnFJRO.Text = "JRO"
        Me.BtnFJRO.UseVisualStyleBackColor = True
        '
        'btnLoad
        '
        Me.btnLoad.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnLoad.Location = New System.Drawing.Point(491, 313)
        Me.btnLoad.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.Size = New System.Drawing.Size(56, 56)
        Me.btnLoad.TabIndex = 51
        Me.btnLoad.Text = "Load Expr"
        Me.btnLoad.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnSave.Location = New System.Drawing.Point(551, 313)
        Me.btnSave.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(56, 56)
        Me.btnSave.TabIndex = 52
        Me.btnSave.Text = "Save Expr"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnClr
        '
        Me.btnClr.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnClr.Location = New System.Drawing.Point(431, 313)
        Me.btnClr.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnClr.Name = "btnClr"
        Me.btnClr.Size = New System.Drawing.Size(56, 56)
        Me.btnClr.TabIndex = 61
        Me.btnClr.Text = "Clr Expr"
        Me.btnClr.UseVisualStyleBackColor = True
        '
        'cbtnUltraLarge
        '
        Me.cbtnUltraLarge.BackColor = System.Drawing.SystemColors.Control
        Me.cbtnUltraLarge.Checked = False
        Me.cbtnUltraLarge.Enabled = False
        Me.cbtnUltraLarge.Font = New System.Drawing.Font("Lucida Console", 12.0!)
        Me.cbtnUltraLarge.Location = New System.Drawing.Point(491, 374)
        Me.cbtnUltraLarge.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cbtnUltraLarge.Name = "cbtnUltraLarge"
        Me.cbtnUltraLarge.Size = New System.Drawing.Size(56, 56)
        Me.cbtnUltraLarge.TabIndex = 62
        Me.cbtnUltraLarge.UseVisualStyleBackColor = True
        '
        'cbtnUCase
        '
        Me.cbtnUCase.BackColor = System.Drawing.SystemColors.Control
        Me.cbtnUCase.Checked = False
        Me.cbtnUCase.Enabled = False
        Me.cbtnUCase.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cbtnUCase.Location = New System.Drawing.Point(431, 374)
        Me.cbtnUCase.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cbtnUCase.Name = "cbtnUCase"
        Me.cbtnUCase.Size = New System.Drawing.Size(56, 56)
        Me.cbtnUCase.TabIndex = 50
        Me.cbtnUCase.UseVisualStyleBackColor = True
        '
        'Functions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnESC
        Me.ClientSize = New System.Drawing.Size(618, 443)
        Me.Controls.Add(Me.cbtnUltraLarge)
        Me.Controls.Add(Me.btnClr)
        Me.Controls.Add(Me.btnLoad)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.BtnFJRO)
        Me.Controls.Add(Me.BtnFSRO)
        Me.Controls.Add(Me.BtnFFRO)
        Me.Controls.Add(Me.BtnFpc)
        Me.Controls.Add(Me.BtnFpb)
        Me.Controls.Add(Me.BtnFpa)
        Me.Controls.Add(Me.BtnFpz)
        Me.Controls.Add(Me.BtnFpy)
        Me.Controls.Add(Me.BtnFpx)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.BtnFra)
        Me.Controls.Add(Me.BtnFry)
        Me.Controls.Add(Me.BtnFrx)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.BtnFsc)
        Me.Controls.Add(Me.btnFsb)
        Me.Controls.Add(Me.BtnFsa)
        Me.Controls.Add(Me.BtnFsz)
        Me.Controls.Add(Me.BtnFsy)
        Me.Controls.Add(Me.BtnFsx)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.BtnFmc)
        Me.Controls.Add(Me.BtnFmb)
        Me.Controls.Add(Me.BtnFma)
        Me.Controls.Add(Me.BtnFmz)
        Me.Controls.Add(Me.BtnFmy)
        Me.Controls.Add(Me.BtnFmx)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.BtnFc)
        Me.Controls.Add(Me.BtnFb)
        Me.Controls.Add(Me.BtnFa)
        Me.Controls.Add(Me.BtnFz)
        Me.Controls.Add(Me.BtnFy)
        Me.Controls.Add(Me.BtnFx)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.BtnFe)
        Me.Controls.Add(Me.BtnFpi)
        Me.Controls.Add(Me.BtnFtanh)
        Me.Controls.Add(Me.BtnFtan)
        Me.Controls.Add(Me.BtnFsqrt)
        Me.Controls.Add(Me.BtnFsinh)
        Me.Controls.Add(Me.BtnFsin)
        Me.Controls.Add(Me.BtnFrnd)
        Me.Controls.Add(Me.BtnFpow)
        Me.Controls.Add(Me.BtnFmax)
        Me.Controls.Add(Me.BtnFmin)
        Me.Controls.Add(Me.BtnFlog10)
        Me.Controls.Add(Me.BtnFlog)
        Me.Controls.Add(Me.BtnFfloor)
        Me.Controls.Add(Me.BtnFexp)
        Me.Controls.Add(Me.BtnFcosh)
        Me.Controls.Add(Me.BtnFatan)
        Me.Controls.Add(Me.BtnFasin)
        Me.Controls.Add(Me.BtnFacos)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BtnFabs)
        Me.Controls.Add(Me.cbtnUCase)
        Me.Controls.Add(Me.btnESC)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "Functions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Functions"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnESC As System.Windows.Forms.Button
    Friend WithEvents cbtnUCase As UCCNC_OSK.CheckButton
    Friend WithEvents BtnFabs As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BtnFacos As System.Windows.Forms.Button
    Friend WithEvents BtnFasin As System.Windows.Forms.Button
    Friend WithEvents BtnFatan As System.Windows.Forms.Button
    Friend WithEvents BtnFcosh As System.Windows.Forms.Button
    Friend WithEvents BtnFexp As System.Windows.Forms.Button
    Friend WithEvents BtnFfloor As System.Windows.Forms.Button
    Friend WithEvents BtnFlog As System.Windows.Forms.Button
    Friend WithEvents BtnFlog10 As System.Windows.Forms.Button
    Friend WithEvents BtnFmin As System.Windows.Forms.Button
    Friend WithEvents BtnFmax As System.Windows.Forms.Button
    Friend WithEvents BtnFpow As System.Windows.Forms.Button
    Friend WithEvents BtnFrnd As System.Windows.Forms.Button
    Friend WithEvents BtnFsin As System.Windows.Forms.Button
    Friend WithEvents BtnFsinh As System.Windows.Forms.Button
    Friend WithEvents BtnFsqrt As System.Windows.Forms.Button
    Friend WithEvents BtnFtan As System.Windows.Forms.Button
    Friend WithEvents BtnFtanh As System.Windows.Forms.Button
    Friend WithEvents BtnFpi As System.Windows.Forms.Button
    Friend WithEvents BtnFe As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BtnFy As System.Windows.Forms.Button
    Friend WithEvents BtnFz As System.Windows.Forms.Button
    Friend WithEvents BtnFa As System.Windows.Forms.Button
    Friend WithEvents BtnFb As System.Windows.Forms.Button
    Friend WithEvents BtnFc As System.Windows.Forms.Button
    Friend WithEvents BtnFmc As System.Windows.Forms.Button
    Friend WithEvents BtnFmb As System.Windows.Forms.Button
    Friend WithEvents BtnFma As System.Windows.Forms.Button
    Friend WithEvents BtnFmz As System.Windows.Forms.Button
    Friend WithEvents BtnFmy As System.Windows.Forms.Button
    Friend WithEvents BtnFmx As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents BtnFsc As System.Windows.Forms.Button
    Friend WithEvents btnFsb As System.Windows.Forms.Button
    Friend WithEvents BtnFsa As System.Windows.Forms.Button
    Friend WithEvents BtnFsz As System.Windows.Forms.Button
    Friend WithEvents BtnFsy As System.Windows.Forms.Button
    Friend WithEvents BtnFsx As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BtnFra As System.Windows.Forms.Button
    Friend WithEvents BtnFry As System.Windows.Forms.Button
    Friend WithEvents BtnFrx As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents BtnFpc As System.Windows.Forms.Button
    Friend WithEvents BtnFpb As System.Windows.Forms.Button
    Friend WithEvents BtnFpa As System.Windows.Forms.Button
    Friend WithEvents BtnFpz As System.Windows.Forms.Button
    Friend WithEvents BtnFpy As System.Windows.Forms.Button
    Friend WithEvents BtnFpx As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents BtnFx As System.Windows.Forms.Button
    Friend WithEvents BtnFFRO As System.Windows.Forms.Button
    Friend WithEvents BtnFSRO As System.Windows.Forms.Button
    Friend WithEvents BtnFJRO As System.Windows.Forms.Button
    Friend WithEvents btnLoad As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClr As System.Windows.Forms.Button
    Friend WithEvents cbtnUltraLarge As UCCNC_OSK.CheckButton
End Class
