' Reads axis words such as "X1.5 Y-2" from one text line into an AllAxes. A regex walk cuts the
' line into tokens, and every match and every stretch of text between matches becomes its own
' entry in a Collection. Each token is then dispatched on its first letter, so text the pattern
' does not match ends up as a token that fails to parse. The result is True only when every token
' was understood, and axes parsed before a failure still keep their new values.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Globalization
Imports System.Text.RegularExpressions

Friend Class LineSplitter

    ''' <summary>
    ''' Matches an axis letter with optional spaces, sign and number ("X-1", "y 2,5", "Z.5"), a lone
    ''' S, or the '@' end marker. Letters match in either case because of the IgnoreCase option
    ''' below.
    ''' </summary>
    Private Const sControlsPattern As String = "(([abcxyz]\s*[+-]?([0-9]+([\.,][0-9]*)?|[\.,][0-9]+)\s*)|(s)|(@))"

    Public Shared Function GetCoordsFromLine(line As String, ByRef Axes As AllAxes) As Boolean

        Dim sRegex As Match
        Dim Parsed As Boolean = True

        Dim sLine As String = Trim(line.Replace(vbTab, ""))
        Dim sControls As String = ""
        Dim iControlsEnd As Integer = 0
        Dim iControlsBegin As Integer = 0
        Dim c As Collection
        Dim s As String
        Dim sVal As Double
        Dim HasSpindle As Boolean
        ' The '@' sentinel forces one last match, so any text after the final axis word is still
        ' cut off as a token; Case "@" then skips the sentinel itself.
        sLine = sLine & "@"

        c = New Collection
        s = ""
        HasSpindle = False
        Try
            ' A match timeout returns False before any axis is touched.
            sRegex = Regex.Match(sLine, sControlsPattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
            Do Until Not sRegex.Success
                sControls = sRegex.Groups(1).Value
                iControlsBegin = sRegex.Groups(1).Index
                ' Text between the previous match and this one, including any text before the
                ' first match, becomes its own token. Mid is 1-based, hence the +1. Example: in
                ' "X1 Q Y2@" the first match "X1 " ends at 3 and "Y2" starts at 5, so "Q " is cut
                ' out and trimmed to "Q".
                If (iControlsBegin <> iControlsEnd) Then
                    s = Mid(sLine, iControlsEnd + 1, iControlsBegin - iControlsEnd)

                    s = Trim(s.ToUpper)
                    c.Add(s)
                End If
                iControlsEnd = iControlsBegin + sRegex.Groups(1).Length

                s = Trim(sControls.ToUpper)
                c.Add(s)
                sRegex = sRegex.NextMatch()
            Loop
        Catch ex As System.TimeoutException
            Console.WriteLine("Oops!")
            Return False
        End Try
        ' Each parsed axis sets its coordinate and its move flag. An unknown token clears
        ' Parsed, but parsing goes on. For example, "X1.5 Y-2" sets axis 1 to 1.5 and axis 2 to
        ' -2. A ',' decimal reads as a '.' one, whatever the culture.
        For Each s In c
            ' Removes the spaces the pattern allows after the letter, so "X -1" becomes "X-1"
            ' before the number is read.
            s = s.Replace(" ", "").Replace(",", ".")
            Select Case Left(s, 1)
                Case "A"
                    If Double.TryParse(Mid(s, 2), NumberStyles.Float, CultureInfo.InvariantCulture, sVal) Then Axes.SetAxis(4, sVal, True) Else Console.WriteLine("Cannot parse '" & s & "'") : Parsed = False
                Case "B"
                    If Double.TryParse(Mid(s, 2), NumberStyles.Float, CultureInfo.InvariantCulture, sVal) Then Axes.SetAxis(5, sVal, True) Else Console.WriteLine("Cannot parse '" & s & "'") : Parsed = False
                Case "C"
                    If Double.TryParse(Mid(s, 2), NumberStyles.Float, CultureInfo.InvariantCulture, sVal) Then Axes.SetAxis(6, sVal, True) Else Console.WriteLine("Cannot parse '" & s & "'") : Parsed = False
                Case "X"
                    If Double.TryParse(Mid(s, 2), NumberStyles.Float, CultureInfo.InvariantCulture, sVal) Then Axes.SetAxis(1, sVal, True) Else Console.WriteLine("Cannot parse '" & s & "'") : Parsed = False
                Case "Y"
                    If Double.TryParse(Mid(s, 2), NumberStyles.Float, CultureInfo.InvariantCulture, sVal) Then Axes.SetAxis(2, sVal, True) Else Console.WriteLine("Cannot parse '" & s & "'") : Parsed = False
                Case "Z"
                    If Double.TryParse(Mid(s, 2), NumberStyles.Float, CultureInfo.InvariantCulture, sVal) Then Axes.SetAxis(3, sVal, True) Else Console.WriteLine("Cannot parse '" & s & "'") : Parsed = False
                ' S only flags the spindle; any number after it is left over as a separate token.
                Case "S"
                    HasSpindle = True
                Case "@"
                Case Else
                    Console.WriteLine("Cannot parse '" & s & "'") : Parsed = False
            End Select
        Next

        If Parsed And HasSpindle Then
            'Mark the axes as saved in case the last block contained only M3/M4 S#####
            With Axes
                ' SetTo with the set's own values changes no coordinate; it only marks the set
                ' saved and refreshes the LED.
                .SetTo(.X, .Y, .Z, .A, .B, .C)
            End With
        End If

        Return Parsed

    End Function

End Class
