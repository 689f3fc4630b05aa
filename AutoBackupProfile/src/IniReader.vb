Imports System.IO

''' <summary>
''' Reads and writes keys of an ini file: sections and keys match regardless of case, values are
''' kept as written, and every write goes to the file at once. Shared by the parts that keep
''' settings in ini files of their own.
''' </summary>
Public Class IniReader

  Public Property Filename As String

  Public Sub New(ByVal fileName As String)
    Me.Filename = fileName
  End Sub

  Public Function ReadString(ByVal section As String, ByVal key As String) As String
    Return ReadString(section, key, "")
  End Function

  Public Function ReadString(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
    If Filename = "" OrElse Not File.Exists(Filename) Then Return defaultValue
    Dim lines As New List(Of String)(File.ReadAllLines(Filename))
    Dim i As Integer = FindKey(lines, section, key, Nothing)
    If i < 0 Then Return defaultValue
    Return lines(i).Substring(lines(i).IndexOf("=") + 1)
  End Function

  Public Sub Write(ByVal section As String, ByVal key As String, ByVal value As String)
    Dim lines As New List(Of String)
    If File.Exists(Filename) Then lines.AddRange(File.ReadAllLines(Filename))
    Dim sectionEnd As Integer
    Dim i As Integer = FindKey(lines, section, key, sectionEnd)
    If i >= 0 Then
      lines(i) = key + "=" + value
    ElseIf sectionEnd >= 0 Then
      lines.Insert(sectionEnd, key + "=" + value)
    Else
      lines.Add("[" + section + "]")
      lines.Add(key + "=" + value)
    End If
    File.WriteAllLines(Filename, lines)
  End Sub

  ''' <summary>
  ''' The line of the key in the section, or -1; sectionEnd is the line after the section's last
  ''' entry, or -1 when there is no such section.
  ''' </summary>
  Private Function FindKey(ByVal lines As List(Of String), ByVal section As String, ByVal key As String, ByRef sectionEnd As Integer) As Integer
    Dim inside As Boolean = False
    sectionEnd = -1
    For i As Integer = 0 To lines.Count - 1
      Dim l As String = lines(i).Trim
      If l.StartsWith("[") AndAlso l.EndsWith("]") Then
        If inside Then Return -1
        inside = String.Equals(l.Substring(1, l.Length - 2).Trim, section, StringComparison.OrdinalIgnoreCase)
        If inside Then sectionEnd = i + 1
      ElseIf inside Then
        If l <> "" Then sectionEnd = i + 1
        Dim eq As Integer = l.IndexOf("=")
        If eq > 0 AndAlso String.Equals(l.Substring(0, eq).Trim, key, StringComparison.OrdinalIgnoreCase) Then Return i
      End If
    Next
    Return -1
  End Function

End Class
