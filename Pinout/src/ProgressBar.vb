' Draws a horizontal progress bar whose filled width is the ratio of the current value to the
' maximum, times the control width, with an optional centred percentage label. The Value setter
' clamps the input, updates the label and repaints only when the pixel width changes. Maximum and
' ShowPercent both assign Value again so clamping and label text are redone through that one path.
' OnPaint computes the same width and layers a white diagonal gloss over a solid fill. A size
' change recentres the label and repaints.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class ProgressBar

    ''' <summary>
    ''' Pixel width at the last repaint request, compared in the Value setter to skip repaints that
    ''' would draw the same bar.
    ''' </summary>
    Protected iLastWidth As Int32 = 0
    Protected dCurrent As Double = 0
    Protected dMax As Double = 100
    Protected bShowPercent As Boolean = True

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Label1.ForeColor = Color.Black
        Me.ForeColor = Color.DeepSkyBlue
    End Sub

    Public Property Value() As Double
        Get
            Return dCurrent
        End Get
        Set(ByVal value As Double)
            'make sure the value stays between 0 and the maximum
            If value < 0 Then
                value = 0
            ElseIf value > dMax Then
                value = dMax
            End If
            dCurrent = value

            'only refresh the UI if we have to display a different width
            If bShowPercent Then
                Label1.Text = ((dCurrent / dMax) * 100).ToString("F2") & "%"
                SetLabelLocation()
            End If
            ' Example: dCurrent 37, dMax 100, Width 200 gives 74 pixels, with the Double result
            ' rounded when stored into Int32.
            Dim iWidth As Int32 = (dCurrent / dMax) * Width
            ' The dCurrent = dMax test forces a repaint at the full value even when the rounded
            ' width has not changed.
            If iWidth <> iLastWidth Or dCurrent = dMax Then
                iLastWidth = iWidth
                Invalidate()
            End If
        End Set
    End Property
    Public Property Maximum() As Double
        Get
            Return dMax
        End Get
        Set(ByVal value As Double)
            ' Zero or negative maximums become 1, so the divisions by dMax in Value and OnPaint
            ' never divide by zero.
            If value <= 0 Then
                value = 1
            End If
            dMax = value
            ' Clamps the value to the new maximum and refreshes the label.
            Me.Value = dCurrent
            Invalidate()
        End Set
    End Property

    Public Property ShowPercent() As Boolean
        Get
            Return bShowPercent
        End Get
        Set(ByVal value As Boolean)
            bShowPercent = value
            Label1.Visible = bShowPercent
            Me.Value = dCurrent
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)

        Dim sbFore As System.Drawing.Brush = New SolidBrush(ForeColor)
        ' The gradient runs from alpha 150 white to fully transparent white across the whole
        ' control, so the gloss stays fixed while the fill width changes.
        Dim gb As New LinearGradientBrush(New Rectangle(0, 0, Width, Height), Color.FromArgb(150, Color.White), Color.FromArgb(0, Color.White), LinearGradientMode.ForwardDiagonal)
        Dim iWidth As Int32 = (dCurrent / dMax) * Width

        e.Graphics.FillRectangle(sbFore, 0, 0, iWidth, Height)
        e.Graphics.FillRectangle(gb, 0, 0, iWidth, Height)

        ' Both brushes are created on every paint and disposed here to release their GDI
        ' resources.
        sbFore.Dispose()
        gb.Dispose()
    End Sub
    Private Sub ProgressBar_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        SetLabelLocation()
        Invalidate()
    End Sub
    Private Sub SetLabelLocation()
        ' Centres the label, then moves it up and left by 1 pixel for FixedSingle and 2 for
        ' Fixed3D. Example: Width 200 and label width 40 give x = 80 with no border.
        Select Case BorderStyle
            Case Windows.Forms.BorderStyle.None
                Label1.Location = New Point(Me.Width / 2 - Label1.Width / 2, Height / 2 - Label1.Height / 2)
            Case Windows.Forms.BorderStyle.FixedSingle
                Label1.Location = New Point(Me.Width / 2 - Label1.Width / 2 - 1, Height / 2 - Label1.Height / 2 - 1)
            Case Windows.Forms.BorderStyle.Fixed3D
                Label1.Location = New Point(Me.Width / 2 - Label1.Width / 2 - 2, Height / 2 - Label1.Height / 2 - 2)
            Case Else
                Label1.Location = New Point(Me.Width / 2 - Label1.Width / 2, Height / 2 - Label1.Height / 2)
        End Select

    End Sub
End Class
