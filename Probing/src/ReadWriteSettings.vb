' Wraps UC.Writekey and UC.Readkey so every key lands in the section set by SetSection, which
' therefore has to be called before any read or write. Write overloads turn values into text, and
' Read overloads fetch and parse a key with a fallback. TryParse overloads parse text that has
' already been fetched, such as the fields of a split entry.
Option Explicit On
Option Strict On
Option Infer Off

Imports Plugininterface
Imports System.Windows.Forms
Imports System.Linq

Friend Class ReadWriteSettings

    Private UCP As UCCNCplugin
    Private UC As Entry
    Private Section As String = ""

    Public Sub New(ucplugin As UCCNCplugin)

        UCP = ucplugin
        UC = UCP.UC

    End Sub

    Public Sub SetSection(sect As String)

        Section = sect

    End Sub


    Public Sub Write(key As String, content As String)
        UC.Writekey(Section, key, content)
    End Sub

    Public Sub Write(key As String, content As Double)
        ' Formats in the current culture, and Read(Double) parses in it too, so values round-trip
        ' only while the culture stays the same.
        UC.Writekey(Section, key, content.ToString)
    End Sub

    Public Sub Write(key As String, content As Integer)
        UC.Writekey(Section, key, content.ToString)
    End Sub

    Public Sub Write(key As String, content As Boolean)
        UC.Writekey(Section, key, content.ToString)
    End Sub


    ''' <summary>
    ''' "---" marks a missing key. dest is filled even when the field count differs, but the result
    ''' is True only on an exact count; "1,2,True" with count 15 gives three fields and returns
    ''' False.
    ''' </summary>
    Public Function Read(ByRef dest() As String, key As String, count As Integer) As Boolean
        Dim tmp As String = UC.Readkey(Section, key, "---")
        If tmp = "---" Then dest = {} : Return False
        dest = tmp.Split(","c)
        Return dest.Count = count
    End Function

    Public Sub Read(key As String, ByRef variable As Double, defvalue As Double)
        ' The default is passed to Readkey as text, so a missing key and an unparsable value both
        ' end up as defvalue.
        If Not Double.TryParse(UC.Readkey(Section, key, defvalue.ToString), variable) Then variable = defvalue
    End Sub

    Public Sub Read(key As String, ByRef variable As Integer, defvalue As Integer)
        If Not Integer.TryParse(UC.Readkey(Section, key, defvalue.ToString), variable) Then variable = defvalue
    End Sub

    Public Sub Read(key As String, ByRef variable As Boolean, defvalue As Boolean)
        If Not Boolean.TryParse(UC.Readkey(Section, key, defvalue.ToString), variable) Then variable = defvalue
    End Sub


    ''' <summary>
    ''' Double.TryParse writes 0 on failure, so the default has to be assigned explicitly. The
    ''' comma-separated entries hold their numbers with a '.' decimal.
    ''' </summary>
    Public Sub TryParse(value As String, ByRef variable As Double, defvalue As Double)
        If Not Double.TryParse(value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, variable) Then variable = defvalue
    End Sub

    Public Sub TryParse(value As String, ByRef variable As Integer, defvalue As Integer)
        If Not Integer.TryParse(value, variable) Then variable = defvalue
    End Sub

    Public Sub TryParse(value As String, ByRef variable As Boolean, defvalue As Boolean)
        If Not Boolean.TryParse(value, variable) Then variable = defvalue
    End Sub

End Class
