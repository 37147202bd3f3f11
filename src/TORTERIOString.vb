''' <summary>
''' TORTERIO-Stringverarbeitungs-Namespace, StringPart*-Functions, StringReplace-Function, CharCount()
''' </summary>
Public Class TORTERIOString

    ''' <summary>
    ''' Gibt den angegebenen Stringteil des gesamten Strings zurück
    ''' </summary>
    ''' <param name="Str">Eingabestring</param>
    ''' <param name="Part">Stringteil der zurückgegeben werden soll, &gt;= 0, letzter Eintrag: -1</param>
    ''' <param name="SplitChar">Trennzeichen</param>
    ''' <returns>Angeforderter Stringteil</returns>
    Public Shared Function TORTERIO_StringPart(ByVal Str As String, ByVal Part As Integer, ByVal SplitChar As String) As String
        ' Starts as the empty string, and that is what comes back whenever Str or SplitChar is
        ' empty, Part is out of range, or anything in the Try throws. A Nothing Str throws on
        ' .Length and is caught here, so it also yields "".
        Dim localString As String = ""
        Try
            ' Both strings must be non-empty before splitting. An empty Str has no parts, and an
            ' empty separator would only hand back the whole string.
            If Str.Length > 0 AndAlso SplitChar.Length > 0 Then
                ' Microsoft.VisualBasic.Split treats the whole SplitChar string as one separator,
                ' not as a set of characters. For example, Split("a;b;c", ";") gives
                ' {"a","b","c"}, with indexes 0 to 2.
                Dim partStringArr As String() = Split(Str, SplitChar)
                If Part = -1 Then
                    ' Part = -1 picks the last piece: "c" for "a;b;c". If the separator never
                    ' occurs, the last piece is the whole string.
                    localString = partStringArr(UBound(partStringArr))
                Else
                    ' Any index outside 0..UBound leaves the result "". For example, Part = 5 on
                    ' "a;b;c" returns "". So does any negative Part other than -1, because the
                    ' lower bound is 0.
                    If Part >= partStringArr.GetLowerBound(0) AndAlso Part <= partStringArr.GetUpperBound(0) Then
                        localString = partStringArr(Part)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return localString
    End Function
    ''' <summary>
    ''' Gibt den angegebenen Stringteil des gesamten Strings zurück, wenn dieser von zwei unterschiedlichen Zeichen umgeben ist
    ''' </summary>
    ''' <param name="Str">Eingabestring</param>
    ''' <param name="Part">Stringteil der zurückgegeben werden soll, &gt;= 0, letzter Eintrag: -1</param>
    ''' <param name="LeftSplitChar">Trennzeichen links</param>
    ''' <param name="RightSplitChar">Trennzeichen rechts</param>
    ''' <param name="IgnoreRightCharIfMissing">True -> Es wird kein Fehler generiert, wenn das rechte Trennzeichen fehlt, dann wird der gesamte Rest nach dem linken Trennzeichen als Inhalt zurückgegeben</param>
    ''' <returns>Angeforderter String-Teil</returns>
    Public Shared Function TORTERIO_StringPart2(ByVal Str As String, ByVal Part As Integer, ByVal LeftSplitChar As String, ByVal RightSplitChar As String, Optional ByVal IgnoreRightCharIfMissing As Boolean = False) As String
        ' Stays "" when the delimiter counts are too small, or when no right delimiter follows and
        ' IgnoreRightCharIfMissing is False. There is no Try here, so a Nothing Str throws out of
        ' the CharCount calls to the caller.
        Dim RetStr As String = ""
        ' Part n needs at least n+1 left delimiters in the whole string. For "[a][b]" with "[" the
        ' count is 2, so Part 1 is accepted and Part 2 is rejected. Part = -1 skips this count
        ' check.
        If Part < -1 OrElse (Part >= 0 AndAlso TORTERIOString.TORTERIO_CharCount(Str, LeftSplitChar) < Part + 1) Then
            'Ungültige Anzahl links übermittelt
        Else
            ' The right delimiter is only counted over the whole string, not checked for position.
            ' Its real position is handled further down by InStr.
            If Not IgnoreRightCharIfMissing AndAlso TORTERIOString.TORTERIO_CharCount(Str, RightSplitChar) < Part + 1 Then
                'Ungültige Anzahl rechts übermittelt
            Else
                ' Element 0 holds the text before the first left delimiter, so the content of part
                ' n starts in element n+1.
                Dim partStringArr As String() = Split(Str, LeftSplitChar)
                Dim localPartString As String = ""
                ' For -1 only the text after the last left delimiter is used.
                If Part = -1 Then
                    localPartString = partStringArr(UBound(partStringArr))
                Else
                    ' The loop joins elements Part+1..end again and puts back the left delimiters
                    ' that Split removed. On the last pass it drops the trailing delimiter it just
                    ' added. The count check above guarantees iMax >= Part+1, so the loop runs at
                    ' least once. Example: "[a][b]" splits into {"", "a]", "b]"}. Part 0 builds
                    ' "a][b][", which is trimmed to "a][b]".
                    Dim iMax, i As Integer
                    iMax = partStringArr.GetUpperBound(0)
                    For i = Part + 1 To iMax
                        localPartString &= partStringArr(i) & LeftSplitChar
                        If iMax = i Then
                            localPartString = Left(localPartString, localPartString.Length - LeftSplitChar.Length)
                        End If
                    Next
                End If

                ' InStr is 1-based, so the result is everything before the first right delimiter.
                ' Continuing the example, "a][b]" with "]" gives InStr = 2 and returns "a". Part 1
                ' returns "b".
                If InStr(localPartString, RightSplitChar) > 0 Then
                    RetStr = Left(localPartString, InStr(localPartString, RightSplitChar) - 1)
                ElseIf IgnoreRightCharIfMissing = True Then
                    RetStr = localPartString
                End If
            End If
        End If
        Return RetStr
    End Function
    ''' <summary>
    ''' Iterativer Stringreplace der mit Groß- und Klein-Zeichen zurecht kommt
    ''' </summary>
    ''' <param name="Expression">String, in dem gesucht und ersetzt werden soll</param>
    ''' <param name="FindStr">String, der ersetzt werden soll</param>
    ''' <param name="ReplaceStr">String, durch den der FindStr ersetzt werden soll, wenn Nothing uder Leerstring übergeben wird, dann wird ein Leerstring als Ersetzung angenommen</param>
    ''' <param name="IgnoreCase">Groß/Klein-Zeichen-Ersetzung vollziehen</param>
    ''' <param name="Start">(nur bei IgnoreCase=False) Ab der wievielten Position im String soll die Suche begonnen werden, siehe Replace()</param>
    ''' <param name="Count">(nur bei IgnoreCase=False) Anzahl der durchzuführenden Ersetzungen, siehe Replace()</param>
    ''' <param name="Compare">(Nur bei IgnoreCase=False) In <see cref="Microsoft.VisualBasic.CompareMethod">Microsoft.VisualBasic.CompareMethod</see> können Sie angeben, welche Art von Vergleichsoperation während der Auswertung verwendet werden soll. Sehen Sie sich die Compare-Einstellungen für Objektzuweisungen in der Online-Hilfe an. </param>
    ''' <returns>Ersetzter String</returns>
    Public Shared Function TORTERIO_StringReplace(ByVal Expression As String, _
            ByVal FindStr As String, ByVal ReplaceStr As String, ByVal IgnoreCase As Boolean, Optional ByVal Start As Integer = 1, _
            Optional ByVal Count As Integer = -1, _
            Optional ByVal Compare As CompareMethod = CompareMethod.Binary) As String
        ' The default result is the unchanged Expression, which is used by the ignore-case branch
        ' when a guard fails.
        Dim RetStr As String = Expression
        If Not IgnoreCase Then
            ' The case-sensitive path hands Start, Count and Compare straight to VB Replace. VB
            ' Replace returns the string starting at Start, so Start > 1 drops the leading
            ' characters. Compare = Text still matches case-insensitively even though IgnoreCase
            ' is False.
            RetStr = Replace(Expression, FindStr, ReplaceStr, Start, Count, Compare)
        Else
            ' The ignore-case path needs a non-empty Expression and FindStr. Start, Count and
            ' Compare are not used on this path.
            If Not Expression Is Nothing AndAlso Expression.Length > 0 AndAlso Not FindStr Is Nothing AndAlso FindStr.Length > 0 Then
                ' An uppercased copy is used only for finding matches, and RetStr carries the
                ' original casing. Each replacement edits both strings at the same position, so an
                ' index found in the copy is also valid in RetStr.
                Dim Expressionupper As String = Expression.ToUpper
                Dim FindStrupper As String = FindStr.ToUpper
                ' A Nothing replacement becomes "", so a match is then simply removed. IIf returns
                ' Object, hence the ToString.
                Dim ReplaceStrLocal As String = IIf(ReplaceStr Is Nothing, "", ReplaceStr).ToString
                Dim ReplaceStrupper As String = ReplaceStrLocal.ToUpper

                Dim pos As Integer = 0
                ' searchFrom stays 0 unless the replacement contains FindStr. So each pass
                ' normally searches the already edited string from the start again. Matches
                ' created where the replacement meets its neighbours are then replaced too. For
                ' example, "aabb" with "ab" → "" gives "ab" and then "", where VB Replace would
                ' give "ab".
                Dim searchFrom As Integer = 0
                While (Expressionupper.IndexOf(FindStrupper, searchFrom) >= 0)
                    ' IndexOf is 0-based, so Left(x, pos) keeps exactly the pos characters before
                    ' the match. Mid is 1-based, so Mid(x, posend + 1) starts right after the
                    ' match. Example: "aXbx" with "x" → "-" gives "a-bx" at pos 1 and then "a-b-"
                    ' at pos 3.
                    pos = Expressionupper.IndexOf(FindStrupper, searchFrom)
                    Dim posend As Integer = pos + FindStr.Length
                    Expressionupper = Left(Expressionupper, pos) & ReplaceStrupper & Mid(Expressionupper, posend + 1)
                    RetStr = Left(RetStr, pos) & ReplaceStrLocal & Mid(RetStr, posend + 1)
                    ' If the replacement itself contains FindStr, searching from the start again
                    ' would never end. In that case the search moves past the inserted text.
                    ' Example: "aa" with "a" → "ba". Pos 0 gives "baa" with searchFrom 2. Pos 2
                    ' gives "baba" with searchFrom 4, which finds nothing, so the loop ends.
                    If ReplaceStrupper.Contains(FindStrupper) Then
                        searchFrom = pos + ReplaceStrupper.Length
                    End If
                End While
            Else
                ' A Nothing or empty Expression or FindStr returns Expression as it was, including
                ' Nothing.
                RetStr = Expression
            End If
        End If

        Return RetStr
    End Function
    ''' <summary>
    ''' SearchChar wird in Str gesucht, gibt zurück, wie oft es vorkommt
    ''' </summary>
    ''' <param name="Str">String in dem das Zeichen gesucht wird</param>
    ''' <param name="SearchChar">Zeichen das gesucht wird</param>
    ''' <returns>Anzahl der Vorkommen von SearchChar in Str</returns>
    Public Shared Function TORTERIO_CharCount(ByVal Str As String, ByVal SearchChar As String) As Integer
        'Ermittelt, wie oft das Anz-Zeichen im String vorkommt.
        Dim ret As Integer = 0
        ' An empty Str or SearchChar counts as 0. A Nothing argument throws on .Length, and this
        ' method does not catch it.
        If Str.Length > 0 AndAlso SearchChar.Length > 0 Then
            ' Split yields one more piece than there are non-overlapping matches, so UBound equals
            ' the count. For example, "a;b;c" with ";" gives 2. A multi-character SearchChar
            ' counts substrings, for example "<<" in "<<I;3;X;X>>-<<C;1>>" gives 2.
            ret = UBound(Split(Str, SearchChar))
        End If
        Return ret
    End Function
    ''' <summary>
    ''' TORTERIOSyntax ist die Unterklasse, welche die Syntaxprüfung für Attributswerte von Objekten durchführen soll.
    ''' </summary>
    Public Class TORTERIOSyntax
        ''' <summary>
        ''' Syntaxprüfung für Text-Attribute
        ''' </summary>
        ''' <param name="Str">String zu überprüfender Wert</param>
        ''' <param name="SyntaxStr">Syntax-Vorschrift an der geprüft werden soll</param>
        ''' <param name="ignoreCase">Unterschied zwischen Groß/Klein-Zeichen ignorieren?</param>
        ''' <param name="isEmptyAllowed">Leerer Wert erlaubt?</param>
        ''' <param name="RetErrLanguage">Sprache der Meldungen: 0=Englisch; 1=Deutsch</param>
        ''' <param name="RetErrStr">Fehlermeldungstext</param>
        ''' <param name="AttTagString">Attribut-Bezeichner welcher hinter dem Fehlertext zur Erklärung angezeigt werden soll.</param>
        ''' <returns>Precondition: Übergabeparameter sind nicht nothing / Postcondition: Test erfolgreich True/False</returns>
        Public Shared Function compareString(ByVal Str As String, ByRef SyntaxStr As String, _
                                     ByVal ignoreCase As Boolean, ByVal isEmptyAllowed As Boolean, _
                                     ByVal RetErrLanguage As Integer, ByRef RetErrStr As String, _
                                     Optional ByVal AttTagString As String = "") As Boolean
            ' RetVal only turns True on an explicit success path. RetErrStr is the single error
            ' flag shared with the check helpers: every later step runs only while it is still
            ' empty.
            Dim RetVal As Boolean = False
            RetErrStr = ""
            Try
                ' Both sides are trimmed before comparing. A Nothing Str or SyntaxStr throws here
                ' and ends up in the Catch below as an unknown error. SyntaxStr is ByRef but is
                ' never assigned.
                Dim SyntaxStrTrimmed As String = SyntaxStr.Trim
                Dim AttValue As String = Str.Trim
                ' Uppercasing covers the whole syntax, including literal text and the
                ' allowed-character lists of C rules. Without ignoreCase those comparisons are
                ' case-sensitive.
                If ignoreCase Then
                    SyntaxStrTrimmed = SyntaxStrTrimmed.ToUpper
                    AttValue = AttValue.ToUpper
                End If
                ' A value that is empty after trimming skips all syntax rules, and only
                ' isEmptyAllowed decides the outcome.
                If Not AttValue.Length <= 0 Then
                    ' An empty syntax, or a syntax that is exactly <<C;X>>, accepts any non-empty
                    ' value. ToUpper is applied here so that a lowercase <<c;x>> also matches when
                    ' ignoreCase is False.
                    If SyntaxStrTrimmed.Length > 0 AndAlso Not SyntaxStrTrimmed.ToUpper = "<<C;X>>" Then
                        ' Element 0 is the literal text before the first rule, and every later
                        ' element has the form "rule>>literal". For example,
                        ' "A-<<I;3;X;X>>/<<C;2>>" gives {"A-", "I;3;X;X>>/", "C;2>>"}.
                        Dim SyntaxArr As String() = Split(SyntaxStrTrimmed, "<<")

                        '1. Durchlauf der Syntaxübereinstimmung: Die Syntax wird anhand eingebundener "Nebenbedingungen" geprüft.
                        'Die Nebenbedingungen werden sortiert nach ihrer Position im Syntax-String abgearbeitet und abgeprüft. Jede einzelne
                        'Syntaxnebenbedingung wird hier abgehandelt, dafür gibt es die Einreihungen namens
                        '<<Int;Vorkommastellen;MinValue;MaxValue>>,
                        '<<Doub;Vorkommastellen;Nachkommastellen;Dezimalzeichen;MinValue;MaxValue>> und
                        '<<C;Anzahl;erlaubte Zeichen>>
                        '<<Int;3;-111;445>> : In einer Integer-Zahl soll die Vorkommastelle genau 3-Stellen lang sein
                        'Text zwischen den Nebenbedingungen muss im Wert an dieser Stelle genau so vorkommen.
                        '<<C;X>> bedeutet keine Prüfung
                        For i As Integer = 0 To SyntaxArr.GetUpperBound(0)
                            If SyntaxArr(i).Length > 0 Then
                                Dim SyntaxStr2 As String = SyntaxArr(i)
                                Dim LeftString As String = ""
                                ' An element without ">>", normally element 0, is treated entirely
                                ' as literal text.
                                If SyntaxStr2.IndexOf(">>") >= 0 Then
                                    LeftString = Left(SyntaxArr(i), SyntaxArr(i).IndexOf(">>"))
                                    ' IndexOf is 0-based. Adding 1 for Mid being 1-based and 2 for
                                    ' the length of ">>" gives +3, so SyntaxStr2 becomes the
                                    ' literal after the rule.
                                    SyntaxStr2 = Mid(SyntaxStr2, SyntaxStr2.IndexOf(">>") + 3)

                                    ' Only the first letter selects the checker, so "I", "Int",
                                    ' "D" and "Doub" all work. A rule with any other letter is
                                    ' skipped without an error, but its following literal is still
                                    ' checked. AttValue is passed as the helpers' ByRef RestValue,
                                    ' and they cut the part they accept off its front. Str is
                                    ' passed only for messages.
                                    Select Case Left(LeftString, 1).ToUpper
                                        Case "C"
                                            checkCharacter(SyntaxArr, i, LeftString, AttValue, Str, RetErrLanguage, RetErrStr, AttTagString)
                                        Case "D"
                                            checkDouble(SyntaxArr, i, LeftString, AttValue, Str, RetErrLanguage, RetErrStr, AttTagString)
                                        Case "I"
                                            checkInteger(SyntaxArr, i, LeftString, AttValue, Str, RetErrLanguage, RetErrStr, AttTagString)
                                    End Select
                                End If
                                ' The literal must match the front of the remaining value exactly
                                ' and is then removed. For example, the remaining value "/AB" with
                                ' literal "/" leaves "AB".
                                If RetErrStr.Length = 0 AndAlso SyntaxStr2.Length > 0 Then
                                    If AttValue.StartsWith(SyntaxStr2) Then
                                        AttValue = Mid(AttValue, SyntaxStr2.Length + 1)
                                    Else
                                        ' Language 1 gives German text, and any other number gives
                                        ' English. The same convention holds in every message
                                        ' below.
                                        Select Case RetErrLanguage
                                            Case 1
                                                RetErrStr = "Wert fehlerhaft '" & SyntaxStr2 & "' fehlt vor '" & AttValue & "'" & getErrStr(Str, SyntaxStr, AttTagString)
                                            Case Else
                                                RetErrStr = "Value-Error '" & SyntaxStr2 & "' missing before '" & AttValue & "'" & getErrStr(Str, SyntaxStr, AttTagString)
                                        End Select
                                    End If
                                End If
                            End If
                            ' Checking stops at the first rule or literal that sets an error.
                            If RetErrStr.Length > 0 Then
                                Exit For
                            End If
                        Next
                        '2. Durchlauf der Syntaxübereinstimmung: Überzählige Attributswert-Zeichen (die von den Nebenbedingungen des
                        'Syntax-Wertes nicht verbraucht wurden) machen den Wert ungültig.
                        If RetErrStr.Length = 0 AndAlso AttValue.Length > 0 Then
                            ' Characters that no rule or literal consumed make the value invalid.
                            ' For example, "A-1234" against "A-<<I;X;X;X>>" consumes "A-1234"
                            ' fully, but "A-12x" leaves "x" and fails here.
                            Select Case RetErrLanguage
                                Case 1
                                    RetErrStr = "Attributswert fehlerhaft, zu viele Zeichen '" & AttValue & "'" & getErrStr(Str, SyntaxStr, AttTagString)
                                Case Else
                                    RetErrStr = "Value-Error, to much characters '" & AttValue & "'" & getErrStr(Str, SyntaxStr, AttTagString)
                            End Select
                        Else
                            ' Reached either on an error or when the whole value was consumed, so
                            ' True comes only in the second case. Example: "A-123" against
                            ' "A-<<I;3;X;X>>" strips "A-", the integer rule consumes "123", and
                            ' the result is True.
                            RetVal = (RetErrStr.Length = 0)

                        End If
                    Else
                        ' No rules to check, so any non-empty value passes.
                        RetVal = True
                    End If
                Else
                    ' The empty-value result depends only on the caller's flag.
                    If isEmptyAllowed Then
                        RetVal = True
                    Else
                        Select Case RetErrLanguage
                            Case 1
                                RetErrStr = "Attributswert leer " & getErrStr(Str, SyntaxStr, AttTagString)
                            Case Else
                                RetErrStr = "Value is empty " & getErrStr(Str, SyntaxStr, AttTagString)
                        End Select
                    End If
                End If
            Catch ex As Exception
                ' This catches exceptions raised in compareString itself, such as Nothing
                ' arguments. The helpers catch their own exceptions. RetVal stays False, and the
                ' exception message is appended after a line break.
                Select Case RetErrLanguage
                    Case 1
                        RetErrStr = "Unbekannter Fehler bei Attributswertprüfung" & getErrStr(Str, SyntaxStr, AttTagString) & vbCrLf & ex.Message
                    Case Else
                        RetErrStr = "Unknown Error at SyntaxCheck" & getErrStr(Str, SyntaxStr, AttTagString) & vbCrLf & ex.Message
                End Select
            End Try
            Return RetVal
        End Function
        ''' <summary>
        ''' Parses the rule body "I;digits;min;max". It takes the leading integer off RestValue,
        ''' checks it against min, max and digit count, and removes it from RestValue only if every
        ''' check passes.
        ''' </summary>
        Private Shared Sub checkInteger(ByVal SyntaxArr As String(), ByVal SyntaxIndex As Integer, ByVal SyntaxStr As String, ByRef RestValue As String, _
                                        ByVal AttValue As String, ByVal RetErrLanguage As Integer, ByRef RetErrStr As String, _
                                        ByVal AttTagString As String)
            Try
                'Siehe Details dazu unter compareString()
                '<<Int;Vorkommanstellen;MinValue;MaxValue>>
                Dim SyntaxStrArr As String() = SyntaxStr.Split(";")
                ' Fields 1 to 3 must all exist. A shorter rule throws IndexOutOfRange and is
                ' reported by the Catch as an integer error. "X" in any field switches that check
                ' off. Commas become points because Val only reads "." as a decimal separator.
                Dim VorkommaStelle As String = SyntaxStrArr(1).ToUpper
                Dim MinValue As String = SyntaxStrArr(2).Replace(",", ".").ToUpper
                Dim MaxValue As String = SyntaxStrArr(3).Replace(",", ".").ToUpper
                'Checking...: Restwert (Vor Kommastellen) + Minwert + Maxwert + gültige Vorkommaanzahl + Restwert
                'Der Attributwert wird gegen die Attributs-Ganzzahl-Syntax geprüft und zugleich wird kontrolliert,
                'ob die erlaubte MinValue-Grenze unterschritten wird, oder die erlaubte MaxValue-Grenze überschritten wird.
                Dim tmpVorkommaAttValue As String = ""
                Dim tmpValidChars As String = ""
                Dim IntValueInd As Integer
                ' The loop collects the leading run of digits, with a minus sign allowed only as
                ' the first character. For example, "-42ab" gives "-42". At i = RestValue.Length,
                ' Mid returns "", and IndexOf("") is 0, so nothing is appended and the loop simply
                ' ends.
                For i As Integer = 0 To RestValue.Length
                    Dim Akchar As String = Mid(RestValue, i + 1, 1)
                    If i = 0 Then
                        tmpValidChars = "-0123456789"
                    Else
                        tmpValidChars = "0123456789"
                    End If
                    If Not tmpValidChars.IndexOf(Akchar) >= 0 Then
                        Exit For
                    Else
                        tmpVorkommaAttValue &= Akchar
                    End If
                Next
                ' Val gives 0 for "" or "-". A value starting with a non-digit therefore passes as
                ' 0, consumes nothing, and is left for the following literal or the leftover
                ' check.
                IntValueInd = Val(tmpVorkommaAttValue)

                If RetErrStr.Length = 0 Then
                    If Not MinValue = "X" Then
                        ' The comparison is numeric. For example, with min -111 the value "-200"
                        ' fails, and the message shows the whole remaining value.
                        If IntValueInd < Val(MinValue) Then
                            Select Case RetErrLanguage
                                Case 1
                                    RetErrStr = "Attributswert-Teil (" & RestValue & ") kleiner als erlaubter Mindestwert " & MinValue & getErrStr(AttValue, SyntaxStr, AttTagString)
                                Case Else
                                    RetErrStr = "Part of Value (" & RestValue & ") less than MinValue " & MinValue & getErrStr(AttValue, SyntaxStr, AttTagString)
                            End Select
                        End If
                    End If
                End If
                If RetErrStr.Length = 0 Then
                    If Not MaxValue = "X" Then
                        ' Same as the minimum, against the upper bound. For example, with max 445
                        ' the value "500" fails.
                        If IntValueInd > Val(MaxValue) Then
                            Select Case RetErrLanguage
                                Case 1
                                    RetErrStr = "Attributswert-Teil (" & RestValue & ") groesser als erlaubter Maximalwert " & MaxValue & getErrStr(AttValue, SyntaxStr, AttTagString)
                                Case Else
                                    RetErrStr = "Part of Value (" & RestValue & ") larger than MaxValue " & MaxValue & getErrStr(AttValue, SyntaxStr, AttTagString)
                            End Select
                        End If
                    End If
                End If
                If RetErrStr.Length = 0 Then
                    If Not VorkommaStelle = "X" Then
                        ' A positive count means exactly that many characters, and a negative
                        ' count means at most its absolute value. The count includes a leading
                        ' minus. For example, <<I;3;X;X>> accepts "123" and "-12" but rejects
                        ' "1234", while <<I;-3;X;X>> also accepts "12".
                        Dim ANZ As Integer = Val(VorkommaStelle)
                        If ANZ < 0 Then
                            If tmpVorkommaAttValue.Length > -ANZ Then
                                Select Case RetErrLanguage
                                    Case 1
                                        RetErrStr = "Unzulässige Anzahl Vorkommastellen" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                    Case Else
                                        RetErrStr = "Disallowed number of pre-decimal positions" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                End Select
                            End If
                        ElseIf ANZ > 0 Then
                            If tmpVorkommaAttValue.Length <> ANZ Then
                                Select Case RetErrLanguage
                                    Case 1
                                        RetErrStr = "Unzulässige Anzahl Vorkommastellen" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                    Case Else
                                        RetErrStr = "Disallowed number of pre-decimal positions" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                End Select
                            End If
                        Else
                            ' A count of 0 is reported as a fault in the syntax definition, not in
                            ' the value. "X" is the way to allow any length.
                            Select Case RetErrLanguage
                                Case 1
                                    RetErrStr = "Fehler in Syntaxdefinition '<<" & SyntaxStr & ">>', Vorkommastellenanzahl darf nicht = 0 sein" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                Case Else
                                    RetErrStr = "Error in Syntaxdefinition '<<" & SyntaxStr & ">>', pre-decimal positions-count has to be <> 0 sein" & getErrStr(AttValue, SyntaxStr, AttTagString)
                            End Select
                        End If
                    End If
                End If
                If RetErrStr.Length = 0 Then
                    ' The accepted characters are removed only on success. Mid is 1-based, so
                    ' Length + 1 starts right after them.
                    RestValue = Mid(RestValue, tmpVorkommaAttValue.Length + 1)
                End If
            Catch ex As Exception
                Select Case RetErrLanguage
                    Case 1
                        ' The message includes the remaining value at the time of failure.
                        RetErrStr = "Fehler bei Attributswertprüfung-Integer (" & RestValue & ")" & getErrStr(AttValue, SyntaxStr, AttTagString)
                    Case Else
                        RetErrStr = "Error during ValueSyntax-Check (Type: Integer) (" & RestValue & ")" & getErrStr(AttValue, SyntaxStr, AttTagString)
                End Select
            End Try
        End Sub
        ''' <summary>
        ''' Parses the rule body "D;pre;post;separator;min;max". It reads the integer digits, one
        ''' separator character and the fractional digits, then checks the separator, the value
        ''' range and both digit counts before consuming them.
        ''' </summary>
        Private Shared Sub checkDouble(ByVal SyntaxArr As String(), ByVal SyntaxIndex As Integer, ByVal SyntaxStr As String, ByRef RestValue As String, _
                                       ByVal AttValue As String, ByVal RetErrLanguage As Integer, ByRef RetErrStr As String, _
                                       ByVal AttTagString As String)
            Try
                'Siehe Details dazu unter compareString()
                '<<Doub;Vorkommanstellen;Nachkommastellen;Dezimalzeichen;MinValue;MaxValue>>
                Dim SyntaxStrArr As String() = SyntaxStr.Split(";")
                ' Fields 1 to 5 must all exist, otherwise the Catch reports a double error. Field
                ' 3 picks the separator rule: P requires ".", K requires ",", and X allows either.
                Dim VorkommaStelle As String = SyntaxStrArr(1).ToUpper
                Dim NachkommaStelle As String = SyntaxStrArr(2).ToUpper
                Dim CheckedDelimiter As String = SyntaxStrArr(3).ToUpper 'P=Prüfsymbol [.] muss Punkt sein, K=Prüfsymbol[,] muss Komma sein, X=Symbol kann Punkt oder Komma sein
                Dim MinValue As String = SyntaxStrArr(4).Replace(",", ".").ToUpper
                Dim MaxValue As String = SyntaxStrArr(5).Replace(",", ".").ToUpper
                'Checking...: Vorkommastellen + Dezimalzeichen + Nachkommastellen + Minwert + Maxwert +
                'Vorkommaanzahl + Nachkommaanzahl + Restwert.
                'Im ersten Schritt werden alle vor dem Komma stehenden Zeichen erfasst, erlaubt sind Ziffern von 0-9 und das Minuszeichen,
                'später, wenn das nächste Zeichen ermittelt wurde, wird geprüft, ob dieses in den erlaubten Kommazeichen enthalten ist.
                Dim tmpVorkommaAttValue As String = ""
                Dim tmpValidChars As String = ""
                ' The integer part is scanned exactly as in checkInteger: an optional leading
                ' minus, then digits.
                For i As Integer = 0 To RestValue.Length
                    Dim Akchar As String = Mid(RestValue, i + 1, 1)
                    If i = 0 Then
                        tmpValidChars = "-0123456789"
                    Else
                        tmpValidChars = "0123456789"
                    End If
                    If Not tmpValidChars.IndexOf(Akchar) >= 0 Then
                        Exit For
                    Else
                        tmpVorkommaAttValue &= Akchar
                    End If
                Next
                'Kommazeichen ermitteln
                Dim Kommazeichen As String = Mid(RestValue, tmpVorkommaAttValue.Length + 1, 1)
                ' The fractional scan starts one character past the separator position. The
                ' separator itself is never checked as a digit.
                Dim tmpNachKommaAttValue As String = ""
                tmpValidChars = "0123456789"
                ' Mid(RestValue, i + 1) reads the character after the separator. For example,
                ' "12,50x" gives integer "12", separator "," and fraction "50". The scan stops at
                ' "x".
                For i As Integer = tmpVorkommaAttValue.Length + 1 To RestValue.Length
                    Dim Akchar As String = Mid(RestValue, i + 1, 1)
                    If Not tmpValidChars.IndexOf(Akchar) >= 0 Then
                        Exit For
                    Else
                        tmpNachKommaAttValue &= Akchar
                    End If
                Next
                ' The separator is checked before the numbers. If the value ends right after the
                ' integer digits, the separator is "", which fails P, K and X. So a separator is
                ' required whenever one of those is set. A field value other than P, K or X skips
                ' this check, yet one character is still skipped.
                If RetErrStr.Length = 0 Then
                    Dim msg As String = ""
                    Select Case RetErrLanguage
                        Case 1
                            msg = "Ungültiges Dezimalzeichen "
                        Case Else
                            msg = "Invalid Decimal-Separator "
                    End Select
                    Select Case CheckedDelimiter
                        Case "P"
                            If Not Kommazeichen = "." Then
                                RetErrStr = msg & getErrStr(AttValue, SyntaxStr, AttTagString)
                            End If
                        Case "K"
                            If Not Kommazeichen = "," Then
                                RetErrStr = msg & getErrStr(AttValue, SyntaxStr, AttTagString)
                            End If
                        Case "X"
                            If Not (Kommazeichen = "." OrElse Kommazeichen = ",") Then
                                RetErrStr = msg & getErrStr(AttValue, SyntaxStr, AttTagString)
                            End If
                    End Select
                End If

                ' The number is rebuilt with "." whatever separator was actually used, because Val
                ' only reads a point. For example, "12,50" becomes Val("12.50") = 12.5, and "12,"
                ' becomes 12.
                Dim DoubleValueInd As Double = Val(tmpVorkommaAttValue & "." & tmpNachKommaAttValue)
                If RetErrStr.Length = 0 Then
                    If Not MinValue = "X" Then
                        ' The range checks use the rebuilt value, with commas in min and max
                        ' already turned into points.
                        If DoubleValueInd < Val(MinValue) Then
                            Select Case RetErrLanguage
                                Case 1
                                    RetErrStr = "Attributswert-Teil (" & RestValue & ") kleiner als erlaubter Mindestwert " & MinValue & getErrStr(AttValue, SyntaxStr, AttTagString)
                                Case Else
                                    RetErrStr = "Part of Value (" & RestValue & ") is less than MinValue " & MinValue & getErrStr(AttValue, SyntaxStr, AttTagString)
                            End Select
                        End If
                    End If
                End If
                If RetErrStr.Length = 0 Then
                    If Not MaxValue = "X" Then
                        ' Same as the minimum, against the upper bound.
                        If DoubleValueInd > Val(MaxValue) Then
                            Select Case RetErrLanguage
                                Case 1
                                    RetErrStr = "Attributswert-Teil (" & RestValue & ") groesser als erlaubter Maximalwert " & MaxValue & getErrStr(AttValue, SyntaxStr, AttTagString)
                                Case Else
                                    RetErrStr = "Part of Value (" & RestValue & ") is larger than MaxValue " & MaxValue & getErrStr(AttValue, SyntaxStr, AttTagString)
                            End Select
                        End If
                    End If
                End If
                If RetErrStr.Length = 0 Then
                    If Not VorkommaStelle = "X" Then
                        ' This digit count works as in checkInteger and includes a leading minus.
                        Dim ANZ As Integer = Val(VorkommaStelle)
                        If ANZ < 0 Then
                            If tmpVorkommaAttValue.Length > -ANZ Then
                                Select Case RetErrLanguage
                                    Case 1
                                        RetErrStr = "Unzulässige Anzahl Vorkommastellen" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                    Case Else
                                        RetErrStr = "Invalid count of pre-decimal places" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                End Select
                            End If
                        ElseIf ANZ > 0 Then
                            If tmpVorkommaAttValue.Length <> ANZ Then
                                Select Case RetErrLanguage
                                    Case 1
                                        RetErrStr = "Unzulässige Anzahl Vorkommastellen" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                    Case Else
                                        RetErrStr = "Invalid count of pre-decimal places" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                End Select
                            End If
                        Else
                            Select Case RetErrLanguage
                                Case 1
                                    RetErrStr = "Fehler in Syntaxdefinition '<<" & SyntaxStr & ">>', Vorkommastellenanzahl darf nicht = 0 sein " & getErrStr(AttValue, SyntaxStr, AttTagString)
                                Case Else
                                    RetErrStr = "Error in Syntaxdefinition '<<" & SyntaxStr & ">>', number of pre-decimal places hast to be <> 0 " & getErrStr(AttValue, SyntaxStr, AttTagString)
                            End Select
                        End If
                    End If
                End If
                If RetErrStr.Length = 0 Then
                    If Not NachkommaStelle = "X" Then
                        ' The fractional count follows the same rules: exact when positive, at
                        ' most its absolute value when negative, and 0 is a definition error. For
                        ' example, <<D;X;2;K;X;X>> accepts "3,14" and rejects "3,1".
                        Dim ANZ As Integer = Val(NachkommaStelle)
                        If ANZ < 0 Then
                            If tmpNachKommaAttValue.Length > -ANZ Then
                                Select Case RetErrLanguage
                                    Case 1
                                        RetErrStr = "Unzulässige Anzahl Nachkommastellen" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                    Case Else
                                        RetErrStr = "Invalid count of decimal places" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                End Select
                            End If
                        ElseIf ANZ > 0 Then
                            If tmpNachKommaAttValue.Length <> ANZ Then
                                Select Case RetErrLanguage
                                    Case 1
                                        RetErrStr = "Unzulässige Anzahl Nachkommastellen" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                    Case Else
                                        RetErrStr = "Invalid count of decimal places" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                End Select
                            End If
                        Else
                            Select Case RetErrLanguage
                                Case 1
                                    RetErrStr = "Fehler in Syntaxdefinition '<<" & SyntaxStr & ">>', Nachkommastellenanzahl darf nicht = 0 sein" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                Case Else
                                    RetErrStr = "Error in Syntaxdefinition '<<" & SyntaxStr & ">>', number of decimal places has to be <> 0 sein" & getErrStr(AttValue, SyntaxStr, AttTagString)
                            End Select
                        End If
                    End If
                End If
                If RetErrStr.Length = 0 Then
                    ' The removal point is the integer digits plus fraction digits, plus 1 for the
                    ' separator and 1 because Mid is 1-based. For example, "12,50x" gives Mid(..,
                    ' 6) = "x".
                    RestValue = Mid(RestValue, tmpVorkommaAttValue.Length + tmpNachKommaAttValue.Length + 2)
                End If
            Catch ex As Exception
                Select Case RetErrLanguage
                    Case 1
                        ' This catches short rule bodies and other failures in this check.
                        RetErrStr = "Fehler bei Attributswertprüfung-Double (" & RestValue & ")" & getErrStr(AttValue, SyntaxStr, AttTagString)
                    Case Else
                        RetErrStr = "Error during ValueSyntax-Check (Type: Double) (" & RestValue & ")" & getErrStr(AttValue, SyntaxStr, AttTagString)
                End Select
            End Try
        End Sub
        ''' <summary>
        ''' Handles C rules. "X" takes all the rest, n takes exactly n characters, and "n;list"
        ''' takes n characters that must appear inside the list.
        ''' </summary>
        Private Shared Sub checkCharacter(ByVal SyntaxArr As String(), ByVal SyntaxIndex As Integer, ByVal SyntaxStr As String, ByRef RestValue As String, _
                                          ByVal AttValue As String, ByVal RetErrLanguage As Integer, ByRef RetErrStr As String, _
                                          ByVal AttTagString As String)
            Try
                'Siehe Details dazu unter compareString()
                '<<C;X>> Beliebige restliche Zeichen, nur als letzter Teil der Syntaxdefinition erlaubt
                '<<C;n>> Genau n beliebige Zeichen
                '<<C;n;Zeichen>> Genau n Zeichen, die als Teilstring in "|Zeichen|" enthalten sein müssen
                Dim CharacterAnzahlSt As String = TORTERIOString.TORTERIO_StringPart(SyntaxStr, 1, ";").ToUpper
                ' "X" is only accepted when this rule sits in the last element of SyntaxArr, and
                ' it then empties RestValue. A literal after it still belongs to that element. So
                ' "A<<C;X>>B" clears the rest, and the literal "B" is then reported missing.
                If CharacterAnzahlSt = "X" Then
                    If SyntaxIndex <> SyntaxArr.GetUpperBound(0) Then
                        Select Case RetErrLanguage
                            Case 1
                                RetErrStr = "Syntaxdefinition variable Stringlaenge '<<" & SyntaxStr & ">>' noch nicht zugelassen, wenn nicht an letzter Stelle der Syntaxdefinition" & getErrStr(AttValue, SyntaxStr, AttTagString)
                            Case Else
                                RetErrStr = "Syntaxdefinition variable stringlength '<<" & SyntaxStr & ">>' not allowed yet, except as last part of the syntax-definition" & getErrStr(AttValue, SyntaxStr, AttTagString)
                        End Select
                    Else
                        RestValue = ""
                    End If
                Else
                    ' Val turns a non-numeric count into 0, which ends in the definition error
                    ' below. Negative counts are rejected as well.
                    Dim ANZ As Integer = Val(CharacterAnzahlSt)
                    If ANZ < 0 Then
                        Select Case RetErrLanguage
                            Case 1
                                RetErrStr = "Syntaxdefinition variable Stringlaenge mit Maximallaengenangabe '<<" & SyntaxStr & ">>' noch nicht zugelassen" & getErrStr(AttValue, SyntaxStr, AttTagString)
                            Case Else
                                RetErrStr = "Syntaxdefinition variable stringlength with MaxLen '<<" & SyntaxStr & ">>' not allowed yet" & getErrStr(AttValue, SyntaxStr, AttTagString)
                        End Select
                    ElseIf ANZ > 0 Then
                        ' Fewer remaining characters than n is a value error, not a definition
                        ' error.
                        If RestValue.Length >= ANZ Then
                            ' A third field exists when the rule body has at least two semicolons.
                            ' StringPart takes only field 2, so a semicolon inside the list would
                            ' cut it short.
                            If TORTERIOString.TORTERIO_CharCount(SyntaxStr, ";") > 1 Then
                                Dim KannEnthalten As String = "|" & TORTERIOString.TORTERIO_StringPart(SyntaxStr, 2, ";") & "|"
                                ' The n characters are tested as one block, as a substring of the
                                ' list wrapped in "|". For example, <<C;2;DE|AT>> builds
                                ' "|DE|AT|", which accepts "DE" and "AT" and rejects "CH".
                                If KannEnthalten.Contains(Left(RestValue, ANZ)) Then
                                    RestValue = Mid(RestValue, ANZ + 1)
                                Else
                                    Select Case RetErrLanguage
                                        Case 1
                                            RetErrStr = "Syntaxdefinition '<<" & SyntaxStr & ">>' erlaubt die Zeichen '" & Left(RestValue, ANZ) & "' nicht" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                        Case Else
                                            RetErrStr = "Syntaxdefinition '<<" & SyntaxStr & ">>' does not allow the characters '" & Left(RestValue, ANZ) & "'" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                    End Select
                                End If
                            Else
                                ' Without a list, any n characters are accepted and removed.
                                RestValue = Mid(RestValue, ANZ + 1)
                            End If
                        Else
                            Select Case RetErrLanguage
                                Case 1
                                    RetErrStr = "Attributswert fehlerhaft '<<" & SyntaxStr & ">>' laenger als verbleibender Wert '" & RestValue & "'" & getErrStr(AttValue, SyntaxStr, AttTagString)
                                Case Else
                                    RetErrStr = "Value Error '<<" & SyntaxStr & ">>' characters missing  '" & RestValue & "'" & getErrStr(AttValue, SyntaxStr, AttTagString)
                            End Select
                        End If
                    Else
                        Select Case RetErrLanguage
                            Case 1
                                RetErrStr = "Fehler in Syntaxdefinition '<<" & SyntaxStr & ">>', Stringlaenge darf nicht = 0 sein" & getErrStr(AttValue, SyntaxStr, AttTagString)
                            Case Else
                                RetErrStr = "Error in syntax-definition '<<" & SyntaxStr & ">>', stringlength has to be <> 0 sein" & getErrStr(AttValue, SyntaxStr, AttTagString)
                        End Select
                    End If
                End If
            Catch ex As Exception
                Select Case RetErrLanguage
                    Case 1
                        ' The message shows the remaining value at the point of failure.
                        RetErrStr = "Fehler bei Attributswertprüfung-Character (" & RestValue & ")" & getErrStr(AttValue, SyntaxStr, AttTagString)
                    Case Else
                        RetErrStr = "Error during ValueSyntax-Check (Type: Character) (" & RestValue & ")" & getErrStr(AttValue, SyntaxStr, AttTagString)
                End Select
            End Try
        End Sub
        ''' <summary>
        ''' Builds the suffix appended to every message. The check helpers pass compareString's
        ''' untrimmed Str and only their own rule body, while compareString passes the full syntax.
        ''' So the suffix shows the single rule for rule errors and the whole syntax for the others.
        ''' </summary>
        Private Shared Function getErrStr(ByVal Str As String, ByVal SyntaxStr As String, _
                                          Optional ByVal AttTagString As String = "") As String
            Dim localStr As String = ""
            ' An empty tag gives the shorter "TextWert" form, without the attribute name.
            If AttTagString <> "" Then
                localStr = " (AttWert (" & AttTagString & "): '" & Str & "' / AttSyntax: " & SyntaxStr & ")"
            Else
                localStr = " (TextWert '" & Str & "' / AttSyntax: " & SyntaxStr & ")"
            End If
            Return localStr
        End Function
    End Class
End Class
