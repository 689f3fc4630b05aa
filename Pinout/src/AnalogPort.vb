''' <summary>
''' The base of the analog channel views: the variables and attachments of the channels, their live
''' values and the warnings. Reset clears what LoadSettings fills, so a reload does not repeat it.
''' </summary>
Public Class AnalogPort
    Inherits UserControl

    Private Const MaxChannels As Integer = 8

    Friend Overridable Sub SetAnInVar(ByVal ptr As Integer, ByVal value As String)
    End Sub
    Friend Overridable Function GetAnInVar(ByVal ptr As Integer) As String
        Return ""
    End Function
    Friend Overridable Sub SetAnOutVar(ByVal ptr As Integer, ByVal value As String)
    End Sub
    Friend Overridable Function GetAnOutVar(ByVal ptr As Integer) As String
        Return ""
    End Function
    Friend Overridable Sub SetAnInValue(ByVal ptr As Integer, ByVal value As Integer)
    End Sub
    Friend Overridable Sub SetAnOutValue(ByVal ptr As Integer, ByVal value As Integer, ByVal varvalue As Double)
    End Sub
    Default Friend Overridable Property AttachToAnInput(ByVal ptr As Integer) As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)
        End Set
    End Property
    Friend Overridable Sub AddWarning(ByVal value As String)
    End Sub

    Public Sub Reset()
        For ptr As Integer = 1 To MaxChannels
            SetAnInVar(ptr, "")
            SetAnOutVar(ptr, "")
            AttachToAnInput(ptr) = ""
        Next
        For Each c As Control In Controls.Find("tbWarning", True)
            c.Text = ""
            c.Visible = False
        Next
    End Sub
End Class
