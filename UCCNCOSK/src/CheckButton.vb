''' <summary>
''' A button that can stay pressed: Checked (also settable before the handle exists) draws it
''' with a pressed look.
''' </summary>
Public Class CheckButton
    Inherits Button

    Private _Checked As Boolean

    Public Property Checked As Boolean
        Get
            Return _Checked
        End Get
        Set(ByVal value As Boolean)
            _Checked = value
            FlatStyle = If(value, FlatStyle.Flat, FlatStyle.Standard)
            FlatAppearance.BorderSize = If(value, 3, 1)
            BackColor = If(value, SystemColors.ControlDark, SystemColors.Control)
            UseVisualStyleBackColor = Not value
        End Set
    End Property
End Class
