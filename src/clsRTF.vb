''' <summary>
''' A RichTextBox that knows the program's text markup. The variables' texts mark formatting with
''' &lt;...&gt; tags (&lt;sub&gt;, &lt;sup&gt;, &lt;b&gt;, &lt;i&gt;, &lt;u&gt; and their closing forms); Validate_RTF_String
''' turns them into RTF control words. RenderTo draws the RTF into a grid cell. The Windows way
''' (EM_FORMATRANGE) does not exist under Mono, so the RTF is read into runs here and each run is
''' drawn with DrawString. The constructor does no work beyond the RichTextBox's own, since xDeclare
''' builds one of these when it is first touched.
''' </summary>
Friend Class clsRTF
    Inherits RichTextBox

    ''' <summary>
    ''' Tag and RTF replacement pairs. A trailing space ends each control word.
    ''' </summary>
    Private Shared ReadOnly Tags(,) As String = {
        {"<sub>", "\sub "}, {"</sub>", "\nosupersub "},
        {"<sup>", "\super "}, {"</sup>", "\nosupersub "},
        {"<b>", "\b "}, {"</b>", "\b0 "},
        {"<i>", "\i "}, {"</i>", "\i0 "},
        {"<u>", "\ul "}, {"</u>", "\ulnone "}}

    ''' <summary>
    ''' The RTF last given to Rtf, kept as given: RenderTo reads it rather than the control's own
    ''' re-written copy.
    ''' </summary>
    Private Raw_Rtf As String = ""

    Friend Shadows Property Rtf() As String
        Get
            Return MyBase.Rtf
        End Get
        Set(ByVal value As String)
            Raw_Rtf = value
            Try
                MyBase.Rtf = value
            Catch ex As Exception
                MyBase.Text = ""
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns RTF with every markup tag replaced by its RTF control word; tags are matched without
    ''' regard to case. Text without tags comes back unchanged.
    ''' </summary>
    Friend Function Validate_RTF_String(ByVal RTF As String) As String
        If RTF Is Nothing Then Return ""
        If InStr(RTF, "<") = 0 Then Return RTF
        For k As Integer = 0 To Tags.GetUpperBound(0)
            RTF = Replace(RTF, Tags(k, 0), Tags(k, 1), 1, -1, CompareMethod.Text)
        Next
        Return RTF
    End Function

#Region "Render"

    ''' <summary>
    ''' One piece of text with one format.
    ''' </summary>
    Private Structure strRun
        Dim Text As String
        Dim Size As Single
        Dim Style As FontStyle
        Dim Shift As Integer      '-1 subscript, 0 normal, 1 superscript
        Dim NewLine As Boolean
    End Structure

    Private Structure strState
        Dim Size As Single
        Dim Style As FontStyle
        Dim Shift As Integer
        Dim Skip As Boolean
    End Structure

    ''' <summary>
    ''' Draws the RTF last set into r: lines top to bottom, vertically centred when they fit,
    ''' sub- and superscripts smaller and shifted, all in ForeColor and clipped to r.
    ''' </summary>
    Friend Sub RenderTo(ByVal g As Graphics, ByVal r As Rectangle)
        Dim Runs As ArrayList = Parse_Runs(Raw_Rtf)
        Dim fmt As New StringFormat(StringFormat.GenericTypographic)
        fmt.FormatFlags = fmt.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces

        ' Line height from the largest normal size met.
        Dim BaseSize As Single = Me.Font.Size
        For Each run As strRun In Runs
            If run.Size > 0 Then BaseSize = run.Size : Exit For
        Next
        Dim LineHeight As Single
        Using f As New Font(Me.Font.FontFamily, BaseSize)
            LineHeight = f.GetHeight(g)
        End Using
        Dim nLines As Integer = 1
        For Each run As strRun In Runs
            If run.NewLine Then nLines += 1
        Next
        ' A trailing \par does not make a visible line.
        If Runs.Count > 0 AndAlso CType(Runs(Runs.Count - 1), strRun).NewLine Then nLines -= 1

        Dim Top As Single = r.Y + 1
        If nLines * LineHeight < r.Height Then Top = r.Y + (r.Height - nLines * LineHeight) / 2
        Dim X As Single = r.X + 2
        Dim Y As Single = Top

        Dim OldClip As Region = g.Clip
        g.SetClip(r, Drawing2D.CombineMode.Intersect)
        Using brush As New SolidBrush(Me.ForeColor)
            For Each run As strRun In Runs
                If run.NewLine Then
                    X = r.X + 2
                    Y += LineHeight
                ElseIf Len(run.Text) > 0 Then
                    Dim Size As Single = BaseSize
                    If run.Size > 0 Then Size = run.Size
                    Dim dY As Single = 0
                    If run.Shift <> 0 Then
                        Size *= 0.7F
                        If run.Shift < 0 Then dY = LineHeight * 0.35F Else dY = -LineHeight * 0.1F
                    End If
                    Using f As New Font(Me.Font.FontFamily, Size, run.Style)
                        g.DrawString(run.Text, f, brush, X, Y + dY, fmt)
                        X += g.MeasureString(run.Text, f, New PointF(X, Y), fmt).Width
                    End Using
                End If
            Next
        End Using
        g.Clip = OldClip
    End Sub

    ''' <summary>
    ''' Reads RTF into runs of text. Groups keep their own state; the header groups (font, colour and
    ''' style tables, \* destinations) are skipped; \par and \line end a line; \'hh and \uN give
    ''' characters.
    ''' </summary>
    Private Function Parse_Runs(ByVal RTF As String) As ArrayList
        Dim Runs As New ArrayList
        Dim Stack As New Stack
        Dim State As New strState
        State.Style = FontStyle.Regular
        Dim Buffer As New System.Text.StringBuilder
        Dim i As Integer = 0
        Dim n As Integer = Len(RTF)

        While i < n
            Dim c As Char = RTF(i)
            Select Case c
                Case "{"c
                    Flush(Buffer, State, Runs)
                    Stack.Push(State)
                    i += 1
                Case "}"c
                    Flush(Buffer, State, Runs)
                    If Stack.Count > 0 Then State = Stack.Pop()
                    i += 1
                Case ControlChars.Cr, ControlChars.Lf
                    i += 1
                Case "\"c
                    i += 1
                    If i >= n Then Exit While
                    Dim c2 As Char = RTF(i)
                    If Char.IsLetter(c2) Then
                        Dim j As Integer = i
                        While j < n AndAlso Char.IsLetter(RTF(j))
                            j += 1
                        End While
                        Dim Word As String = RTF.Substring(i, j - i)
                        Dim k As Integer = j
                        If k < n AndAlso (RTF(k) = "-"c Or Char.IsDigit(RTF(k))) Then
                            k += 1
                            While k < n AndAlso Char.IsDigit(RTF(k))
                                k += 1
                            End While
                        End If
                        Dim HasParam As Boolean = (k > j)
                        Dim Param As Integer = 0
                        If HasParam Then Param = CInt(RTF.Substring(j, k - j))
                        If k < n AndAlso RTF(k) = " "c Then k += 1
                        i = k
                        If Not State.Skip Then
                            Select Case Word
                                Case "fonttbl", "colortbl", "stylesheet", "info", "generator", "pict"
                                    State.Skip = True
                                Case Else
                                    Flush(Buffer, State, Runs)
                                    Apply_Control(Word, HasParam, Param, State, Buffer, Runs)
                                    ' \uN is followed by one fallback character, skipped here.
                                    If Word = "u" AndAlso i < n AndAlso RTF(i) <> "\"c AndAlso RTF(i) <> "{"c AndAlso RTF(i) <> "}"c Then i += 1
                            End Select
                        End If
                    ElseIf c2 = "'"c AndAlso i + 2 < n Then
                        Dim Code As Integer = Convert.ToInt32(RTF.Substring(i + 1, 2), 16)
                        If Not State.Skip Then Buffer.Append(System.Text.Encoding.GetEncoding(1252).GetString(New Byte() {CByte(Code)}))
                        i += 3
                    ElseIf c2 = "*"c Then
                        State.Skip = True
                        i += 1
                    Else
                        ' Control symbols: \\ \{ \} give the character, \~ a space; others vanish.
                        If Not State.Skip Then
                            Select Case c2
                                Case "\"c, "{"c, "}"c : Buffer.Append(c2)
                                Case "~"c : Buffer.Append(" "c)
                            End Select
                        End If
                        i += 1
                    End If
                Case Else
                    If Not State.Skip Then Buffer.Append(c)
                    i += 1
            End Select
        End While
        Flush(Buffer, State, Runs)
        Return Runs
    End Function

    ' Closes the text gathered so far into a run with the current state.
    Private Sub Flush(ByVal Buffer As System.Text.StringBuilder, ByVal State As strState, ByVal Runs As ArrayList)
        If Buffer.Length = 0 Then Exit Sub
        Dim run As New strRun
        run.Text = Buffer.ToString
        run.Size = State.Size
        run.Style = State.Style
        run.Shift = State.Shift
        Runs.Add(run)
        Buffer.Length = 0
    End Sub

    ''' <summary>
    ''' Applies one control word to the state, or adds the text or line break it stands for.
    ''' </summary>
    Private Sub Apply_Control(ByVal Word As String, ByVal HasParam As Boolean, ByVal Param As Integer, ByRef State As strState, ByVal Buffer As System.Text.StringBuilder, ByVal Runs As ArrayList)
        Dim IsOn As Boolean = Not (HasParam And Param = 0)
        Select Case Word
            Case "par", "line"
                Dim run As New strRun
                run.NewLine = True
                Runs.Add(run)
            Case "tab" : Buffer.Append("    ")
            Case "u"
                If Param < 0 Then Param += 65536
                Buffer.Append(ChrW(Param))
            Case "fs" : If HasParam Then State.Size = Param / 2.0F
            Case "plain"
                State.Style = FontStyle.Regular
                State.Shift = 0
            Case "b", "i", "ul"
                Dim Flag As FontStyle = FontStyle.Bold
                If Word = "i" Then Flag = FontStyle.Italic
                If Word = "ul" Then Flag = FontStyle.Underline
                If IsOn Then State.Style = State.Style Or Flag Else State.Style = State.Style And Not Flag
            Case "ulnone" : State.Style = State.Style And Not FontStyle.Underline
            Case "sub" : State.Shift = -1
            Case "super" : State.Shift = 1
            Case "nosupersub" : State.Shift = 0
        End Select
    End Sub

#End Region

End Class
