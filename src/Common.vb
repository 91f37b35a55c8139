''' <summary>
''' Evaluates calculator expressions typed as text and formats the results for display. calculate
''' rewrites the string in fixed stages. First, pi and lone e become digits and implicit products
''' get a "*". Then capital-letter variables are swapped for values from getVariableValue, and
''' lowercase function calls are passed to callFunction. Innermost brackets are then solved by a
''' recursive call, and finally "^", then "*" and "/", then "+" and "-" are folded left to right.
''' callFunction and getVariableValue both run calculate on their own text, so the three recurse
''' into each other, while the constant and constantStatus arrays keep per-letter state between
''' calls. manipulateNumber and isInteger turn a result into whole-number, fraction, square-root or
''' decimal text according to menu checks on Main.
''' </summary>
Module Common
    ''' <summary>
    ''' One slot per capital letter, indexed by the letter's code minus that of "A", so 0 is A and
    ''' 25 is Z; values persist across calculate calls.
    ''' </summary>
    Public constant(25) As Double
    ''' <summary>
    ''' Prompt mode read by getVariableValue: 1 asks with an empty box, 2 asks with the last value
    ''' filled in, and any other value uses the stored number without asking; every use leaves it at
    ''' 2.
    ''' </summary>
    Public constantStatus(25) As Byte

    ''' <summary>
    ''' Gets its Double by splicing each partial result back into the string as text until one
    ''' number is left; any exception from parsing or indexing is caught below, shown in a message
    ''' box and turned into 0, which is also what a nested call hands back to its caller.
    ''' </summary>
    Public Function calculate(ByVal expression As String) As Double
        Dim i, leftBracketIndex, lastBracketIndex, lastFuncIndex As Integer
        Dim number, number2 As String
        Dim bracketsOK As Boolean
        i = 0
        ' The string grows while it is scanned, so the bound is read from the current length on
        ' every turn.
        Do Until i > expression.Length - 1
            ' pi is replaced only when neither neighbour is a letter, so longer names holding
            ' those two letters are left alone.
            If expression(i) = "p" AndAlso i <= expression.Length - 2 AndAlso expression(i + 1) = "i" Then
                If i <> 0 AndAlso Char.IsLetter(expression(i - 1)) Then
                ElseIf i < expression.Length - 2 AndAlso Char.IsLetter(expression(i + 2)) Then
                Else
                    expression = expression.Remove(i, 2).Insert(i, "3.141592653589793238")
                    ' The inserted text is 20 characters, so i += 19 leaves i on its last digit
                    ' and the "*" check below still sees it: "2pi" becomes "2*3.14..." and "pi("
                    ' gets a "*" before the bracket.
                    i += 19
                End If
            End If
            ' Capital E is kept out of every letter rule because it marks the exponent in text
            ' like "1E+20", the form a large Double takes when turned back into a string by the
            ' stages below.
            If expression(i) = "e" Then
                If i <> 0 AndAlso Char.IsLetter(expression(i - 1)) Then
                ElseIf i < expression.Length - 1 AndAlso Char.IsLetter(expression(i + 1)) Then
                Else
                    expression = expression.Remove(i, 1).Insert(i, "2.718281828459045235")
                    i += 19
                End If
            End If
            If Char.IsNumber(expression(i)) OrElse expression(i) >= "A" AndAlso expression(i) <= "Z" AndAlso expression(i) <> "E" OrElse expression(i) = ")" Then
                If i < expression.Length - 1 Then
                    ' AndAlso binds tighter than OrElse: a "*" goes after a digit, variable or ")"
                    ' followed by "(" or by a letter other than "E", so "2A" becomes "2*A", "AB" "A*B"
                    ' and ")(" ")*(".
                    If Char.IsLetter(expression(i + 1)) AndAlso expression(i + 1) <> "E" OrElse expression(i + 1) = "(" Then
                        expression = expression.Insert(i + 1, "*")
                        i += 1
                    End If
                End If
            End If
            i += 1
        Loop
        Try
            i = 0
            Do Until i > Len(expression) - 1
                If expression(i) >= "A" AndAlso expression(i) <= "Z" AndAlso expression(i) <> "E" Then
                    expression = expression.Remove(i, 1).Insert(i, getVariableValue(expression(i)))
                    ' Stepping i back makes the scan resume on the first inserted character
                    ' instead of skipping it.
                    i -= 1
                End If
                i += 1
            Loop
            i = 0
            Dim i2, leftBracketNumber As Integer
            leftBracketNumber = 1
            ' Functions are solved before brackets, so a call's whole argument text, brackets and
            ' commas included, reaches callFunction untouched; the name runs from a lowercase
            ' letter up to the first "(" after it, and the depth count finds the matching ")".
            Do Until i > Len(expression) - 1
                If expression(i) >= "a" And expression(i) <= "z" Then
                    For i2 = i + 1 To Len(expression) - 1
                        If expression(i2) = "(" Then
                            leftBracketNumber = 1
                            For lastFuncIndex = i2 + 1 To Len(expression) - 1
                                If expression(lastFuncIndex) = "(" Then
                                    leftBracketNumber += 1
                                End If
                                If expression(lastFuncIndex) = ")" Then
                                    leftBracketNumber -= 1
                                    If leftBracketNumber = 0 Then
                                        ' Mid is 1-based: from i + 1 with length i2 - i it takes
                                        ' the name, and from i2 + 2 the text between the brackets,
                                        ' so "sqrt(4)" becomes "2".
                                        expression = expression.Remove(i, lastFuncIndex - i + 1).Insert(i, callFunction(Mid(expression, i + 1, i2 - i), Mid(expression, i2 + 2, lastFuncIndex - i2 - 1)))
                                        Exit For
                                    End If
                                End If
                            Next
                            ' Without its ")" the call stays as text, and the scan moves on.
                            If leftBracketNumber = 0 Then i = -1
                            Exit For
                        End If
                    Next i2
                End If
                i += 1
            Loop
' The first ")" and the last "(" before it always form a pair with no bracket inside: "(1+(2*3))"
' yields "(2*3)", replaced by "6", then "(1+6)" gives "7".
FindLastBracket:
            bracketsOK = False
            For i = 0 To Len(expression) - 1
                If expression(i) = "(" Then
                    leftBracketIndex = i
                ElseIf expression(i) = ")" Then
                    lastBracketIndex = i
                    bracketsOK = True
                    Exit For
                End If
            Next i
            If bracketsOK Then
                ' Starting at leftBracketIndex + 2 skips the "(", and the length leaves out both
                ' brackets; the recursive result is inserted as text and the search starts over.
                expression = expression.Remove(leftBracketIndex, lastBracketIndex - leftBracketIndex + 1).Insert(leftBracketIndex, calculate(Mid(expression, leftBracketIndex + 2, lastBracketIndex - leftBracketIndex - 1)))
                GoTo FindLastBracket
            End If
            ' Each operator stage reads the right operand forward and the left one backward to the
            ' nearest operator, keeping "E+" and "E-" inside a number; the two saved indexes are
            ' the bounding operators, the string's end or -1, so the Remove takes exactly both
            ' operands and the operator.
            i = 0
            Do Until i > Len(expression) - 1
                If expression(i) = "^" Then
                    number = ""
                    ' The character after "^" is taken unchecked, so a sign right after it stays
                    ' with the exponent: "2^-1" gives 0.5.
                    number2 = expression(i + 1)
                    For i2 = i + 2 To Len(expression) - 1
                        If expression(i2) = "E" AndAlso (expression(i2 + 1) = "-" OrElse expression(i2 + 1) = "+") Then
                            number2 = number2 & "E" & expression(i2 + 1)
                            ' Moving i2 onto the digit after the sign keeps that sign from being
                            ' read as the end of the operand.
                            i2 += 2
                        End If
                        ' A further "^" ends the operand, so powers are taken from the left.
                        If Not (expression(i2) <> "+" And expression(i2) <> "-" And expression(i2) <> "*" And expression(i2) <> "/" And expression(i2) <> "%" And expression(i2) <> "^") Then Exit For
                        number2 = number2 + expression(i2)
                    Next i2
                    lastBracketIndex = i2
                    For i2 = i - 1 To 0 Step -1
                        If (expression(i2) = "-" OrElse expression(i2) = "+") AndAlso i2 <> 0 AndAlso expression(i2 - 1) = "E" Then
                            number = "E" & expression(i2) & number
                            i2 -= 2
                        End If
                        ' As in the "*" and "/" stage, a leading "-" is the base's sign: "(0-2)^2" is 4.
                        If Not (expression(i2) <> "+" And expression(i2) <> "-" And expression(i2) <> "*" And expression(i2) <> "/") AndAlso Not (expression(i2) = "-" AndAlso (i2 = 0 OrElse Not Char.IsNumber(expression(i2 - 1)))) Then Exit For
                        number = expression(i2) & number
                    Next i2
                    leftBracketIndex = i2
                    ' Resetting i restarts the scan, so in "2^3^2" the first "^" is solved first,
                    ' giving "8^2" and then "64".
                    i = -1
                    expression = expression.Remove(leftBracketIndex + 1, lastBracketIndex - leftBracketIndex - 1).Insert(leftBracketIndex + 1, Math.Pow(Double.Parse(number), Double.Parse(number2)))
                End If
                i += 1
            Loop
            ' "*" and "/" share one left-to-right pass, so "8/2*2" becomes "4*2" and then "8".
            i = 0
            Do Until i > Len(expression) - 1
                If expression(i) = "*" Or expression(i) = "/" Then
                    number = ""
                    number2 = expression(i + 1)
                    For i2 = i + 2 To Len(expression) - 1
                        If expression(i2) = "E" AndAlso (expression(i2 + 1) = "-" OrElse expression(i2 + 1) = "+") Then
                            number2 = number2 & "E" & expression(i2 + 1)
                            i2 += 2
                        End If
                        ' Any of + - * / ends the right operand; in "2*-3" the "-" survives only
                        ' because it is the first character, read before this check.
                        If Not (expression(i2) <> "+" And expression(i2) <> "-" And expression(i2) <> "*" And expression(i2) <> "/") Then Exit For
                        number2 = number2 & expression(i2)
                    Next i2
                    lastBracketIndex = i2
                    For i2 = i - 1 To 0 Step -1
                        If (expression(i2) = "-" OrElse expression(i2) = "+") AndAlso i2 <> 0 AndAlso expression(i2 - 1) = "E" Then
                            number = "E" & expression(i2) & number
                            i2 -= 2
                        End If
                        ' A "-" at the start or after another operator is this operand's sign and is taken
                        ' with it.
                        If Not (expression(i2) <> "+" And expression(i2) <> "-" And expression(i2) <> "*" And expression(i2) <> "/") AndAlso Not (expression(i2) = "-" AndAlso (i2 = 0 OrElse Not Char.IsNumber(expression(i2 - 1)))) Then Exit For
                        number = expression(i2) & number
                    Next i2
                    leftBracketIndex = i2
                    If expression(i) = "*" Then
                        expression = expression.Remove(leftBracketIndex + 1, lastBracketIndex - leftBracketIndex - 1).Insert(leftBracketIndex + 1, Double.Parse(number) * Double.Parse(number2))
                    Else
                        expression = expression.Remove(leftBracketIndex + 1, lastBracketIndex - leftBracketIndex - 1).Insert(leftBracketIndex + 1, Double.Parse(number) / Double.Parse(number2))
                    End If
                    i = -1
                End If
                i += 1
            Loop
            i = 0
            Do Until i > Len(expression) - 1
                ' Only a "+" not after E, or a "-" right after a digit, is an operator here.
                ' "1-2-3" becomes "-1-3"; the leading "-" is skipped, and the second "-" takes
                ' "-1" as its left operand, giving "-4".
                If (expression(i) = "+" AndAlso (i = 0 OrElse expression(i - 1) <> "E")) Or ((expression(i) = "-" And i > 0) AndAlso (expression(i - 1) <= "9" And expression(i - 1) >= "0")) Then
                    number = ""
                    number2 = expression(i + 1)
                    For i2 = i + 2 To Len(expression) - 1
                        If expression(i2) = "E" AndAlso (expression(i2 + 1) = "-" OrElse expression(i2 + 1) = "+") Then
                            number2 = number2 & "E" & expression(i2 + 1)
                            i2 += 2
                        End If
                        ' "*", "/" and "^" are gone by now, so only "+" and "-" can end the right
                        ' operand.
                        If Not (expression(i2) <> "+" And expression(i2) <> "-") Then Exit For
                        number2 = number2 & expression(i2)
                    Next i2
                    lastBracketIndex = i2
                    For i2 = i - 1 To 0 Step -1
                        If (expression(i2) = "-" OrElse expression(i2) = "+") AndAlso i2 <> 0 AndAlso expression(i2 - 1) = "E" Then
                            number = "E" & expression(i2) & number
                            i2 -= 2
                        End If
                        If Not (expression(i2) <> "+" And expression(i2) <> "-" And expression(i2) <> "*" And expression(i2) <> "/") AndAlso Not (expression(i2) = "-" AndAlso (i2 = 0 OrElse Not Char.IsNumber(expression(i2 - 1)))) Then Exit For
                        number = expression(i2) & number
                    Next i2
                    leftBracketIndex = i2
                    If expression(i) = "+" Then
                        expression = expression.Remove(leftBracketIndex + 1, lastBracketIndex - leftBracketIndex - 1).Insert(leftBracketIndex + 1, Double.Parse(number) + Double.Parse(number2))
                    Else
                        expression = expression.Remove(leftBracketIndex + 1, lastBracketIndex - leftBracketIndex - 1).Insert(leftBracketIndex + 1, Double.Parse(number) - Double.Parse(number2))
                    End If
                    i = -1
                End If
                i += 1
            Loop
            ' Anything but a single number left here makes Double.Parse throw into the catch
            ' below.
            Return Double.Parse(expression)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns a capital-letter variable's value as text, prompting through InputBox as
    ''' constantStatus says; the answer is itself run through calculate, so it may be an expression
    ''' or use other variables.
    ''' </summary>
    Public Function getVariableValue(ByVal letter As Char) As String
        ' TopMost is cleared while the prompt is open and set again afterwards, so the input box
        ' is not held behind Main.
        Main.TopMost = False
        ' Any status other than 1 or 2 skips the prompt and uses the stored value, but the line
        ' after the Select still sets 2, so the next use will ask.
        Select Case constantStatus(Asc(letter) - Asc("A"))
            Case 1
                constant(Asc(letter) - Asc("A")) = calculate(InputBox("Please the value of varible " & letter, "Varible value input"))
            Case 2
                constant(Asc(letter) - Asc("A")) = calculate(InputBox("Please the value of varible " & letter, "Varible value input", constant(Asc(letter) - Asc("A"))))
        End Select
        constantStatus(Asc(letter) - Asc("A")) = 2
        Main.TopMost = True
        Return constant(Asc(letter) - Asc("A"))
    End Function

    ''' <summary>
    ''' Applies a named function to its raw argument text and returns the result as a string for
    ''' splicing back; most cases pass the argument through calculate, so nested calls and brackets
    ''' inside it work, and an unknown name shows an error box and yields 0.
    ''' </summary>
    Public Function callFunction(ByVal functionName As String, ByVal arguement As String) As String
        Select Case functionName
            Case "sin"
                ' With the degree item checked, sin, cos and tan convert their input from degrees
                ' to radians, and the arc cases convert their output back, so arccos(0) gives 90
                ' instead of about 1.5708.
                If Main.DegToolStripMenuItem.Checked Then
                    Return Math.Sin(calculate(arguement) * Math.PI / 180)
                Else
                    Return Math.Sin(calculate(arguement))
                End If
            Case "cos"
                If Main.DegToolStripMenuItem.Checked Then
                    Return Math.Cos(calculate(arguement) * Math.PI / 180)
                Else
                    Return Math.Cos(calculate(arguement))
                End If
            Case "tan"
                If Main.DegToolStripMenuItem.Checked Then
                    Return Math.Tan(calculate(arguement) * Math.PI / 180)
                Else
                    Return Math.Tan(calculate(arguement))
                End If
            Case "arcsin"
                If Main.DegToolStripMenuItem.Checked Then
                    Return Math.Asin(calculate(arguement)) / Math.PI * 180
                Else
                    Return Math.Asin(calculate(arguement))
                End If
            Case "arccos"
                If Main.DegToolStripMenuItem.Checked Then
                    Return Math.Acos(calculate(arguement)) / Math.PI * 180
                Else
                    Return Math.Acos(calculate(arguement))
                End If
            Case "arctan"
                If Main.DegToolStripMenuItem.Checked Then
                    Return Math.Atan(calculate(arguement)) / Math.PI * 180
                Else
                    Return Math.Atan(calculate(arguement))
                End If
            Case "ln"
                Return Math.Log(calculate(arguement))
            Case "abs"
                Return Math.Abs(calculate(arguement))
            Case "sqrt"
                Return Math.Sqrt(calculate(arguement))
            Case "fac"
                ' For a whole-number argument the recursion counts down to 0, which gives 1:
                ' fac(3) = 3*2*1*1 = 6, and fac(1-1) = 1.
                If calculate(arguement) <= 0 Then Return 1
                ' A non-whole argument stops once it reaches 0 or below: fac(2.5) = 2.5*1.5*0.5*1
                ' = 1.875. The same text is run through calculate three times at each level.
                Return calculate(arguement) * callFunction("fac", calculate(arguement) - 1)
            Case "root"
                ' root(n,x) is x to the power 1/n, so root(3,8) gives 2; the degree is everything
                ' before the first comma, and both parts go straight to Double.Parse, so each must
                ' already be a plain number.
                Return Math.Pow(Double.Parse(Mid(arguement, 2 + arguement.IndexOf(","))), 1 / Double.Parse(Left(arguement, arguement.IndexOf(","))))
            Case "log"
                If arguement.IndexOf(",") = -1 Then
                    Return Math.Log10(calculate(arguement))
                Else
                    ' log(b,x) is ln x / ln b, the base coming first: log(2,8) gives 3 up to
                    ' rounding.
                    Return Math.Log(calculate(Mid(arguement, 2 + arguement.IndexOf(",")))) / Math.Log(calculate(Left(arguement, arguement.IndexOf(","))))
                End If
            Case Else
                MsgBox("Sorry, I can't calculate this function" & functionName, MsgBoxStyle.Critical, "Error")
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' A value within 1E-09 of the nearest integer counts as whole, absorbing the rounding the text
    ''' round-trips leave; every pattern test in manipulateNumber depends on it.
    ''' </summary>
    Public Function isInteger(ByVal number As Double) As Boolean
        Return Math.Abs(number - Math.Round(number)) <= 1.0E-09
    End Function

    ''' <summary>
    ''' Shows up to 10 decimal places when the 小数形式ToolStripMenuItem is checked. Otherwise it tries,
    ''' in order, a whole number, a fraction, a multiple of a square root over a whole number, and a
    ''' fraction plus a square-root term, returning the first match, else decimals.
    ''' </summary>
    Public Function manipulateNumber(ByVal number As Double) As String
        If Main.小数形式ToolStripMenuItem.Checked Then
            Return Format(number, "0.##########")
        Else
            Dim denominator, i, numerator, divisor As Integer
            Dim numberN As String = ""
            If isInteger(number) Then
                Return Format(number, "0")
            Else
                'Normal Fraction
                For denominator = 1 To 10000
                    ' The smallest denominator that makes the value whole wins, so 0.75 prints as
                    ' "3/4" and -0.5 as "-1/2".
                    If isInteger(denominator * number) Then
                        Return Format(denominator * number, "0") & "/" & denominator.ToString
                    End If
                Next
                'Proportion of Irrational Number
                For denominator = 2 To 1000
                    ' Perfect squares are skipped because their roots are whole and would only
                    ' restate a fraction.
                    If Not isInteger(Math.Sqrt(denominator)) Then
                        For numerator = 1 To 1000
                            If isInteger(numerator * number / Math.Sqrt(denominator)) Then
                                numberN = Format(numerator * number / Math.Sqrt(denominator), "0") & "*sqrt(" & denominator.ToString & ")/"
                                ' A match with numerator 1 is built but not returned, and the
                                ' search goes on; sqrt(2)/2 is caught at d = 2, numerator 2,
                                ' giving "1*sqrt(2)/2".
                                If numerator <> 1 Then
                                    Return numberN & numerator.ToString
                                End If
                            End If
                        Next
                    End If
                Next
                'Common Type
                For denominator = 2 To 99
                    If Not isInteger(Math.Sqrt(denominator)) Then
                        For numerator = 1 To 100
                            For divisor = 1 To 100
                                For i = -100 To 100
                                    ' Tests number = a/numerator + i*sqrt(d)/divisor for whole a,
                                    ' looping over d, numerator, divisor, then i from -100 up;
                                    ' 1+sqrt(2) matches at d = 2, numerator 1, divisor 1, i = 1
                                    ' and prints "1+sqrt(2)".
                                    If isInteger((number - i * Math.Sqrt(denominator) / divisor) * numerator) Then
                                        numberN = Format((number - i * Math.Sqrt(denominator) / divisor) * numerator, "0")
                                        If numerator <> 1 Then numberN = numberN & "/" & numerator.ToString
                                        If i > 1 Then
                                            numberN = numberN & "+" & i.ToString & "*sqrt(" & denominator.ToString & ")"
                                        ElseIf i = 1 Then
                                            numberN = numberN & "+sqrt(" & denominator.ToString & ")"
                                        ElseIf i = -1 Then
                                            numberN = numberN & "-sqrt(" & denominator.ToString & ")"
                                        Else
                                            ' Negative i lands here, and i.ToString supplies its
                                            ' own minus sign, as in "1-2*sqrt(3)".
                                            numberN = numberN & i.ToString & "*sqrt(" & denominator.ToString & ")"
                                        End If
                                        ' The divisor follows the whole sqrt term, so
                                        ' "1+sqrt(3)/2" reads back through calculate, which
                                        ' divides before adding, as the same value.
                                        If divisor <> 1 Then numberN = numberN & "/" & divisor.ToString
                                        Return numberN
                                    End If
                                Next
                            Next
                        Next
                    End If
                Next
            End If
            ' Reached when no pattern matched within the search ranges.
            Return Format(number, "0.##########")
        End If
    End Function

End Module
