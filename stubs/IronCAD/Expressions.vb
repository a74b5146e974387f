' Stand-in for IronCAD's expression evaluation of variables and parameters: numbers, + - * / ^, parentheses,
' sqrt/abs/sin/cos/tan (degrees), and references such as "S", "Parent\Part12\Params\S", "Parent\Part12\Shape1\Sizebox\Width".
' Expressions given through the ICApi (IZParameter.Expression) are in system units (metres, radians), others in page units.
Imports IronCADCOMInterop

Namespace ICStandIn

    Public Module Expressions

        Private Class Parser
            Public Text As String
            Public Pos As Integer
            Public Node As ICNode
            Public Depth As Integer
            ''' <summary>References give system units (metres, radians) instead of page units.</summary>
            Public SystemUnits As Boolean

            Private Function Scaled(ByVal p As ICParam) As Double
                Return If(SystemUnits AndAlso p.IsLength, p.PageValue * Node.Doc.UnitScale, p.PageValue)
            End Function

            Private Sub SkipWs()
                While Pos < Text.Length AndAlso Char.IsWhiteSpace(Text(Pos))
                    Pos += 1
                End While
            End Sub

            Private Function Peek() As Char
                SkipWs()
                Return If(Pos < Text.Length, Text(Pos), ChrW(0))
            End Function

            Public Function ParseExpr() As Double
                Dim v As Double = ParseTerm()
                Do
                    Dim c As Char = Peek()
                    If c = "+"c Then
                        Pos += 1 : v += ParseTerm()
                    ElseIf c = "-"c Then
                        Pos += 1 : v -= ParseTerm()
                    Else
                        Return v
                    End If
                Loop
            End Function

            Private Function ParseTerm() As Double
                Dim v As Double = ParsePower()
                Do
                    Dim c As Char = Peek()
                    If c = "*"c Then
                        Pos += 1 : v *= ParsePower()
                    ElseIf c = "/"c Then
                        Pos += 1 : v /= ParsePower()
                    Else
                        Return v
                    End If
                Loop
            End Function

            Private Function ParsePower() As Double
                Dim v As Double = ParseUnary()
                If Peek() = "^"c Then
                    Pos += 1
                    v = Math.Pow(v, ParsePower())
                End If
                Return v
            End Function

            Private Function ParseUnary() As Double
                Dim c As Char = Peek()
                If c = "-"c Then Pos += 1 : Return -ParseUnary()
                If c = "+"c Then Pos += 1 : Return ParseUnary()
                Return ParseAtom()
            End Function

            Private Function ParseAtom() As Double
                Dim c As Char = Peek()
                If c = "("c Then
                    Pos += 1
                    Dim v As Double = ParseExpr()
                    If Peek() <> ")"c Then Throw New FormatException("')' expected")
                    Pos += 1
                    Return v
                End If
                If Char.IsDigit(c) OrElse c = "."c Then
                    Dim st As Integer = Pos
                    While Pos < Text.Length AndAlso (Char.IsDigit(Text(Pos)) OrElse Text(Pos) = "."c OrElse
                          ((Text(Pos) = "e"c OrElse Text(Pos) = "E"c) AndAlso Pos + 1 < Text.Length AndAlso (Char.IsDigit(Text(Pos + 1)) OrElse Text(Pos + 1) = "-"c)))
                        If (Text(Pos) = "e"c OrElse Text(Pos) = "E"c) AndAlso Text(Pos + 1) = "-"c Then Pos += 1
                        Pos += 1
                    End While
                    Return Double.Parse(Text.Substring(st, Pos - st), Globalization.CultureInfo.InvariantCulture)
                End If
                If Char.IsLetter(c) OrElse c = "_"c Then
                    Dim st As Integer = Pos
                    While Pos < Text.Length AndAlso (Char.IsLetterOrDigit(Text(Pos)) OrElse Text(Pos) = "_"c OrElse Text(Pos) = "\"c)
                        Pos += 1
                    End While
                    Dim name As String = Text.Substring(st, Pos - st)
                    If Peek() = "("c AndAlso name.IndexOf("\"c) < 0 Then
                        Pos += 1
                        Dim a As Double = ParseExpr()
                        If Peek() <> ")"c Then Throw New FormatException("')' expected")
                        Pos += 1
                        Select Case name.ToLowerInvariant()
                            Case "sqrt" : Return Math.Sqrt(a)
                            Case "abs" : Return Math.Abs(a)
                            Case "sin" : Return Math.Sin(a * Math.PI / 180)
                            Case "cos" : Return Math.Cos(a * Math.PI / 180)
                            Case "tan" : Return Math.Tan(a * Math.PI / 180)
                        End Select
                        Throw New FormatException("Unknown function " & name)
                    End If
                    Return Resolve(name)
                End If
                Throw New FormatException("Unexpected '" & c & "'")
            End Function

            ''' <summary>Value of a reference path, relative to the expression's node.</summary>
            Private Function Resolve(ByVal path As String) As Double
                Dim segs As String() = path.Split("\"c)
                Dim cur As ICNode = Node
                If segs.Length = 1 Then
                    ' A bare name: a parameter of the node or of an ancestor.
                    Dim n As ICNode = Node
                    While n IsNot Nothing
                        Dim p As ICParam = n.Params.FirstOrDefault(Function(x) String.Equals(x.Name, path, StringComparison.OrdinalIgnoreCase))
                        If p IsNot Nothing Then Return Scaled(p)
                        n = n.ParentNode
                    End While
                    Throw New FormatException("Unknown name " & path)
                End If
                Dim i As Integer = 0
                While i < segs.Length
                    Dim s As String = segs(i)
                    If String.Equals(s, "Parent", StringComparison.OrdinalIgnoreCase) Then
                        cur = cur.ParentNode
                    ElseIf String.Equals(s, "Params", StringComparison.OrdinalIgnoreCase) AndAlso i + 1 < segs.Length Then
                        Dim nm As String = segs(i + 1)
                        Dim p As ICParam = cur.Params.FirstOrDefault(Function(x) String.Equals(x.Name, nm, StringComparison.OrdinalIgnoreCase))
                        If p Is Nothing Then Throw New FormatException("Unknown parameter " & nm)
                        Return Scaled(p)
                    ElseIf (String.Equals(s, "Sizebox", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(s, "Position", StringComparison.OrdinalIgnoreCase) OrElse
                            String.Equals(s, "Anchor", StringComparison.OrdinalIgnoreCase)) AndAlso i + 1 < segs.Length Then
                        Dim d As Double = ComponentValue(cur, s.ToLowerInvariant(), segs(i + 1).ToLowerInvariant())
                        If Not SystemUnits Then Return d
                        If segs(i + 1).ToLowerInvariant() = "rotangle" Then Return d * Math.PI / 180
                        Return If(segs(i + 1).ToLowerInvariant().StartsWith("rot"), d, d * Node.Doc.UnitScale)
                    Else
                        Dim nm As String = s
                        Dim nxt As ICNode = cur.Children.FirstOrDefault(Function(x) String.Equals(x.SysName, nm, StringComparison.OrdinalIgnoreCase))
                        If nxt Is Nothing Then nxt = cur.Children.FirstOrDefault(Function(x) String.Equals(x.Name, nm, StringComparison.OrdinalIgnoreCase))
                        If nxt Is Nothing Then Throw New FormatException("Unknown shape " & nm)
                        cur = nxt
                    End If
                    If cur Is Nothing Then Throw New FormatException("No parent")
                    i += 1
                End While
                Throw New FormatException("Incomplete reference " & path)
            End Function

            Private Shared Function ComponentValue(ByVal n As ICNode, ByVal comp As String, ByVal v As String) As Double
                If comp = "sizebox" Then
                    Dim sb As ICComponent = n.Comp(EyeShapeComponentTypes.triSizeBox)
                    Select Case v
                        Case "length" : Return sb.GetDouble(EyeSizeboxComponentVariables.triLength)
                        Case "width" : Return sb.GetDouble(EyeSizeboxComponentVariables.triWidth)
                        Case "height" : Return sb.GetDouble(EyeSizeboxComponentVariables.triHeight)
                    End Select
                Else
                    Dim c As ICComponent = n.Comp(If(comp = "anchor", EyeShapeComponentTypes.triAnchor, EyeShapeComponentTypes.triPosition))
                    Dim names As String() = {"x", "y", "z", "rotx", "roty", "rotz", "rotangle"}
                    Dim k As Integer = Array.IndexOf(names, v)
                    If k >= 0 Then Return c.GetDouble(k)
                End If
                Throw New FormatException("Unknown value " & comp & "\" & v)
            End Function
        End Class

        <ThreadStatic> Private t_iDepth As Integer

        ''' <summary>Evaluates an expression for a node; False when it cannot (the stored value is used then).</summary>
        Public Function TryEvaluate(ByVal node As ICNode, ByVal strExpr As String, ByRef dResult As Double, Optional ByVal bSystemUnits As Boolean = False) As Boolean
            If node Is Nothing OrElse String.IsNullOrWhiteSpace(strExpr) OrElse t_iDepth > 20 Then Return False
            t_iDepth += 1
            Try
                Dim p As New Parser With {.Text = strExpr, .Node = node, .SystemUnits = bSystemUnits}
                Dim v As Double = p.ParseExpr()
                If p.Pos < strExpr.Trim().Length AndAlso strExpr.Substring(p.Pos).Trim() <> "" Then Return False
                If Double.IsNaN(v) OrElse Double.IsInfinity(v) Then Return False
                dResult = v
                Return True
            Catch ex As Exception
                Return False
            Finally
                t_iDepth -= 1
            End Try
        End Function

    End Module

End Namespace
