' Base user control for the port panels: each overridable member is empty or returns False, an
' empty string or Input, so a subclass overrides only what it supports and the rest quietly do
' nothing.
Option Explicit On 

Friend Class DigitalPort
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Pin direction as returned by GetPinDir; Input is also what the subclasses return for a bad
    ''' pin number.
    ''' </summary>
    Friend Enum IO
        Input = 0
        Output = 1
    End Enum

    Friend Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Friend Overridable Sub Reset()
    End Sub
    Friend Overridable Sub SetLED(ByVal ptr As Integer, ByVal state As Boolean)
    End Sub
    Friend Overridable Function GetLED(ByVal ptr As Integer) As Boolean
        Return False
    End Function
    Friend Overridable Sub SetDB25()
    End Sub
    Friend Overridable Sub SetLPT()
    End Sub
    Friend Overridable Function IsDB25() As Boolean
        Return False
    End Function
    Friend Overridable Sub SetInfo(ByVal ptr As Integer, ByVal value As String)
    End Sub
    Friend Overridable Function GetInfo(ByVal ptr As Integer) As String
        Return ""
    End Function
    Friend Overridable Sub SetAsInputPort()
    End Sub
    Friend Overridable Sub SetAsOutputPort()
    End Sub
    Friend Overridable Function GetPinDir(ByVal ptr As Integer) As IO
        Return IO.Input
    End Function
    Friend Overridable Sub SetPinColor(ByVal ptr As Integer, ByVal color As System.Drawing.Color)
    End Sub
    Friend Overridable Sub HidePin(ByVal ptr As Integer, ByVal hide As Boolean)
    End Sub

End Class
