Imports System.Globalization

''' <summary>
''' Evaluates the calculator's expressions: numbers (also in exponent form), + - * /, unary minus
''' and plus, [ ] for grouping and for function arguments, ; between arguments, #n for the memory
''' snapshot, the built-in functions and constants, and the user functions added with AddFunction.
''' Names match regardless of case. An error gives False with ErrorText and its position.
''' </summary>
Public Class cEval

    ''' <summary>
    ''' GetFunctionType returns one of these, and Name uses it to pick between a constant value, a
    ''' built-in call, a user call or an "Unknown name" error.
    ''' </summary>
    Public Enum eFNType
        UnDef = 0
        BuiltIn = 1
        Constant = 2
        User = 3
    End Enum

    ''' <summary>Params(1) is the first argument.</summary>
    Public Delegate Function UserFunction(ByRef Params() As Double) As Double

    ''' <summary>
    ''' Pairs a delegate with the exact number of arguments that Name requires before it calls the
    ''' delegate.
    ''' </summary>
    Private Class UserFn
        Public Fn As UserFunction
        Public ParamCount As Integer
    End Class

    ''' <summary>
    ''' Maps each built-in name to its exact argument count. The case-insensitive comparer lets
    ''' "sin" find "SIN", and Name passes id.ToUpper so the Select in BuiltIn matches.
    ''' </summary>
    Private Shared ReadOnly BuiltIns As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
        {"ABS", 1}, {"ACOS", 1}, {"ASIN", 1}, {"ATAN", 1}, {"COS", 1}, {"COSH", 1}, {"EXP", 1}, {"FLOOR", 1},
        {"LOG", 1}, {"LOG10", 1}, {"MIN", 2}, {"MAX", 2}, {"POW", 2}, {"RND", 1}, {"SIN", 1}, {"SINH", 1},
        {"SQRT", 1}, {"TAN", 1}, {"TANH", 1}}
    ''' <summary>
    ''' A constant is returned only when no "[" follows it. For "PI[1]" the count check sees 1
    ''' argument against 0 and fails with "PI takes 0 argument(s)".
    ''' </summary>
    Private Shared ReadOnly Constants As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase) From {
        {"PI", Math.PI}, {"E", Math.E}}

    Private ReadOnly UserFunctions As New Dictionary(Of String, UserFn)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Indexed by "#n". When it is Nothing, every "#" reference fails.
    ''' </summary>
    Private Memory() As Double
    Private Text As String
    ''' <summary>
    ''' Zero-based read position in Text. Before failing, the parser moves it back to the start of
    ''' the faulty token, so ParseError points there.
    ''' </summary>
    Private Pos As Integer

    Public Property Result As Double?
    Public Property ErrorText As String = ""
    Public Property ParseText As String = ""
    Public Property ParseError As Integer

    Public Sub New(ByVal memory() As Double)
        Me.Memory = memory
    End Sub

    ''' <summary>
    ''' Only the memory array is replaced. Functions added with AddFunction stay registered.
    ''' </summary>
    Public Sub Reset(ByVal memory() As Double)
        Me.Memory = memory
    End Sub

    ''' <summary>
    ''' User functions are checked first, so AddFunction("sin", ...) shadows the built-in SIN.
    ''' </summary>
    Public Function GetFunctionType(ByVal name As String) As eFNType
        If UserFunctions.ContainsKey(name) Then Return eFNType.User
        If BuiltIns.ContainsKey(name) Then Return eFNType.BuiltIn
        If Constants.ContainsKey(name) Then Return eFNType.Constant
        Return eFNType.UnDef
    End Function

    ''' <summary>
    ''' Assigning by key replaces any earlier function with the same name, whatever its case.
    ''' </summary>
    Public Sub AddFunction(ByVal name As String, ByVal fn As UserFunction, ByVal paramCount As Integer)
        UserFunctions(name) = New UserFn With {.Fn = fn, .ParamCount = paramCount}
    End Sub

    ''' <summary>
    ''' Recursive descent through Expr, Term, Unary and Primary, each reading from Pos. Any Fail
    ''' throws an EvalException, which is caught here and turned into ErrorText and ParseError.
    ''' </summary>
    Public Function Evaluate(ByVal expression As String) As Boolean
        Text = If(expression, "").Trim
        ParseText = Text
        Pos = 0
        ErrorText = ""
        ParseError = 0
        Result = Nothing
        ' Blank or all-space input returns True with Result left as Nothing.
        If Text = "" Then Return True
        Try
            Dim value As Double = Expr()
            SkipSpaces()
            ' For "2 3", Expr stops after 2 and this fails with "Unexpected '3'" at position 2.
            If Pos < Text.Length Then Fail("Unexpected '" & Text(Pos) & "'")
            ' For example "1e308*10" overflows to Infinity and is rejected here, with ParseError
            ' at the end of the text.
            If Double.IsNaN(value) Or Double.IsInfinity(value) Then Fail("The result is not a number")
            Result = value
            Return True
        Catch ex As EvalException
            ErrorText = ex.Message
            ParseError = Pos
            Return False
        End Try
    End Function

    Private Class EvalException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Private Sub Fail(ByVal message As String)
        Throw New EvalException(message)
    End Sub

    ''' <summary>
    ''' Only the space character is skipped, so a tab reaches Primary and fails there.
    ''' </summary>
    Private Sub SkipSpaces()
        Do While Pos < Text.Length AndAlso Text(Pos) = " "c
            Pos += 1
        Loop
    End Sub

    ''' <summary>
    ''' At the end of the text this returns ChrW(0), which matches no operator and makes Primary
    ''' report "Unexpected end of the expression".
    ''' </summary>
    Private Function Peek() As Char
        SkipSpaces()
        Return If(Pos < Text.Length, Text(Pos), ChrW(0))
    End Function

    Private Sub Expect(ByVal c As Char)
        If Peek() <> c Then Fail("'" & c & "' expected")
        Pos += 1
    End Sub

    ''' <summary>
    ''' The loop keeps the operators left-associative: "8-3-2" gives (8-3)-2 = 3.
    ''' </summary>
    Private Function Expr() As Double
        Dim value As Double = Term()
        Do
            Select Case Peek()
                Case "+"c : Pos += 1 : value += Term()
                Case "-"c : Pos += 1 : value -= Term()
                Case Else : Return value
            End Select
        Loop
    End Function

    ''' <summary>
    ''' Term sits below Expr, so "2+3*4" gives 14. A zero divisor moves Pos back to where the
    ''' divisor starts, so "5/0" reports position 2.
    ''' </summary>
    Private Function Term() As Double
        Dim value As Double = Unary()
        Do
            Select Case Peek()
                Case "*"c
                    Pos += 1
                    value *= Unary()
                Case "/"c
                    Pos += 1
                    Dim at As Integer = Pos
                    Dim divisor As Double = Unary()
                    If divisor = 0 Then
                        Pos = at
                        Fail("Division by zero")
                    End If
                    value /= divisor
                Case Else
                    Return value
            End Select
        Loop
    End Function

    ''' <summary>
    ''' The recursion allows repeated signs, so "--3" gives 3. Because Term calls Unary, "-2*3" is
    ''' read as (-2)*3.
    ''' </summary>
    Private Function Unary() As Double
        Select Case Peek()
            Case "-"c : Pos += 1 : Return -Unary()
            Case "+"c : Pos += 1 : Return Unary()
        End Select
        Return Primary()
    End Function

    Private Function Primary() As Double
        Dim c As Char = Peek()
        If c = "["c Then
            Pos += 1
            Dim value As Double = Expr()
            Expect("]"c)
            Return value
        End If
        ' A leading "." is read as a number, so ".5" works, while a lone "." fails as "Invalid
        ' number".
        If Char.IsDigit(c) Or c = "."c Then Return Number()
        ' The index is a full Primary, so "#[1+1]" reads Memory(2). It must be a whole number from
        ' 0 to Memory.Length-1, so "#1.5" fails with Pos right after the "#".
        If c = "#"c Then
            Pos += 1
            Dim at As Integer = Pos
            Dim n As Double = Primary()
            If Memory Is Nothing OrElse n <> Math.Floor(n) OrElse n < 0 OrElse n > Memory.Length - 1 Then
                Pos = at
                Fail("Memory #" & n.ToString(CultureInfo.InvariantCulture) & " does not exist")
            End If
            Return Memory(CInt(n))
        End If
        If Char.IsLetter(c) Then Return Name()
        If c = ChrW(0) Then Fail("Unexpected end of the expression")
        Fail("Unexpected '" & c & "'")
        Return 0
    End Function

    ''' <summary>
    ''' Digits and dots are consumed together, so "1.2.3" reaches TryParse whole and fails at its
    ''' start. The exponent is taken only when digits follow it: "1e5" is 100000, while for "2e" the
    ''' "e" is left over and Evaluate reports it.
    ''' </summary>
    Private Function Number() As Double
        Dim start As Integer = Pos
        Do While Pos < Text.Length AndAlso (Char.IsDigit(Text(Pos)) Or Text(Pos) = "."c)
            Pos += 1
        Loop
        If Pos < Text.Length AndAlso (Text(Pos) = "E"c Or Text(Pos) = "e"c) Then
            Dim e As Integer = Pos + 1
            If e < Text.Length AndAlso (Text(e) = "+"c Or Text(e) = "-"c) Then e += 1
            If e < Text.Length AndAlso Char.IsDigit(Text(e)) Then
                Pos = e
                Do While Pos < Text.Length AndAlso Char.IsDigit(Text(Pos))
                    Pos += 1
                Loop
            End If
        End If
        Dim value As Double
        If Not Double.TryParse(Text.Substring(start, Pos - start), NumberStyles.Float, CultureInfo.InvariantCulture, value) Then
            Pos = start
            Fail("Invalid number")
        End If
        Return value
    End Function

    Private Function Name() As Double
        Dim start As Integer = Pos
        Do While Pos < Text.Length AndAlso Char.IsLetterOrDigit(Text(Pos))
            Pos += 1
        Loop
        Dim id As String = Text.Substring(start, Pos - start)
        Dim args As New List(Of Double)
        ' This is read before the type check, so a constant followed by "[" falls through to the
        ' argument parsing.
        Dim hasArgs As Boolean = (Peek() = "["c)
        Select Case GetFunctionType(id)
            Case eFNType.UnDef
                Pos = start
                Fail("Unknown name '" & id & "'")
            Case eFNType.Constant
                If Not hasArgs Then Return Constants(id)
        End Select
        If hasArgs Then
            Pos += 1
            ' Arguments are full expressions separated by ";". "[]" fails, because Expr then meets
            ' "]".
            args.Add(Expr())
            Do While Peek() = ";"c
                Pos += 1
                args.Add(Expr())
            Loop
            Expect("]"c)
        End If
        ' A constant used with brackets gets a count of 0, and since at least one argument was
        ' parsed it always fails below.
        Dim count As Integer = If(GetFunctionType(id) = eFNType.User, UserFunctions(id).ParamCount, If(GetFunctionType(id) = eFNType.BuiltIn, BuiltIns(id), 0))
        If args.Count <> count Then
            Pos = start
            Fail(id.ToUpper & " takes " & count & " argument(s)")
        End If
        Dim value As Double
        Try
            If GetFunctionType(id) = eFNType.User Then
                ' The array is sized count+1 and filled from index 1, so p(0) stays 0 and
                ' Params(1) is the first argument.
                Dim p(count) As Double
                args.CopyTo(p, 1)
                value = UserFunctions(id).Fn.Invoke(p)
            Else
                value = BuiltIn(id.ToUpper, args)
            End If
        Catch ex As Exception
            Pos = start
            Fail(id.ToUpper & ": " & ex.Message)
        End Try
        ' For example "SQRT[-1]" (NaN) or "LOG[0]" (-Infinity) fails here, with Pos at the
        ' function name.
        If Double.IsNaN(value) Or Double.IsInfinity(value) Then
            Pos = start
            Fail(id.ToUpper & " is not defined here")
        End If
        Return value
    End Function

    Private Shared Function BuiltIn(ByVal id As String, ByVal a As List(Of Double)) As Double
        Select Case id
            Case "ABS" : Return Math.Abs(a(0))
            Case "ACOS" : Return Math.Acos(a(0))
            Case "ASIN" : Return Math.Asin(a(0))
            Case "ATAN" : Return Math.Atan(a(0))
            Case "COS" : Return Math.Cos(a(0))
            Case "COSH" : Return Math.Cosh(a(0))
            Case "EXP" : Return Math.Exp(a(0))
            Case "FLOOR" : Return Math.Floor(a(0))
            Case "LOG" : Return Math.Log(a(0))
            Case "LOG10" : Return Math.Log10(a(0))
            Case "MIN" : Return Math.Min(a(0), a(1))
            Case "MAX" : Return Math.Max(a(0), a(1))
            Case "POW" : Return Math.Pow(a(0), a(1))
            ' Rounds to a whole number with halves away from zero: RND[2.5] gives 3 and RND[-2.5]
            ' gives -3.
            Case "RND" : Return Math.Round(a(0), MidpointRounding.AwayFromZero)
            Case "SIN" : Return Math.Sin(a(0))
            Case "SINH" : Return Math.Sinh(a(0))
            Case "SQRT" : Return Math.Sqrt(a(0))
            Case "TAN" : Return Math.Tan(a(0))
            ' Only names from BuiltIns with a correct count reach this method, so TANH is the only
            ' name left for Case Else.
            Case Else : Return Math.Tanh(a(0))
        End Select
    End Function

End Class
