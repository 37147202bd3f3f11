''' <summary>
''' Checks the TORTERIOString helpers with xUnit: the four string functions are called directly with
''' literal inputs, and compareString is called through the shared Check helper. Check packs
''' compareString's Boolean result and the message it writes to its ByRef parameter into one tuple,
''' so each assertion tests both together. Expected messages repeat the tested value and the syntax,
''' so any change to message wording breaks these tests.
''' </summary>
Public Class TORTERIOStringTests

    ''' <summary>
    ''' Literal "AB", then an integer with exactly three pre-decimal positions, a literal hyphen and
    ''' two characters; "AB123-xy" matches.
    ''' </summary>
    Private Const Syntax As String = "AB<<Int;3;X;X>>-<<C;2>>"

    ' Ruft compareString auf und gibt Ergebnis und Meldung zusammen zurück.
    Private Shared Function Check(ByVal Value As String, ByVal SyntaxStr As String, Optional ByVal Language As Integer = 0, _
                                  Optional ByVal AttTag As String = "", Optional ByVal IgnoreCase As Boolean = False, _
                                  Optional ByVal EmptyAllowed As Boolean = False) As Tuple(Of Boolean, String)
        ' Starts as Nothing, but passing cases expect "", so compareString must assign the message
        ' even on success.
        Dim errStr As String = Nothing
        ' compareString takes IgnoreCase and EmptyAllowed before Language, and AttTag last, which
        ' is a different order from Check's own parameters.
        Dim ok As Boolean = TORTERIOString.TORTERIOSyntax.compareString(Value, SyntaxStr, IgnoreCase, EmptyAllowed, Language, errStr, AttTag)
        Return Tuple.Create(ok, errStr)
    End Function

    <Fact>
    Public Sub StringPart()
        Assert.Equal("b", TORTERIOString.TORTERIO_StringPart("a;b;c", 1, ";"))
        ' A negative index counts from the end, so -1 gives the last part.
        Assert.Equal("c", TORTERIOString.TORTERIO_StringPart("a;b;c", -1, ";"))
        ' An index past the last part returns "" instead of failing.
        Assert.Equal("", TORTERIOString.TORTERIO_StringPart("a;b;c", 3, ";"))
    End Sub

    <Fact>
    Public Sub StringPart2()
        Assert.Equal("x", TORTERIOString.TORTERIO_StringPart2("a[x]b[y]c", 0, "[", "]"))
        Assert.Equal("y", TORTERIOString.TORTERIO_StringPart2("a[x]b[y]c", 1, "[", "]"))
        ' With no closing delimiter the part is "" unless the optional fifth argument is True, in
        ' which case the rest after "[" is returned.
        Assert.Equal("", TORTERIOString.TORTERIO_StringPart2("a[x", 0, "[", "]"))
        Assert.Equal("x", TORTERIOString.TORTERIO_StringPart2("a[x", 0, "[", "]", True))
    End Sub

    <Fact>
    Public Sub StringReplace()
        Assert.Equal("Bye World Bye", TORTERIOString.TORTERIO_StringReplace("Hello World hello", "hello", "Bye", True))
        ' Replaced text is not searched again, so "xx" containing "x" does not loop.
        Assert.Equal("axxa", TORTERIOString.TORTERIO_StringReplace("aXa", "x", "xx", True))
        ' Case-sensitive: VB's Replace returns the text from Start on and makes at most Count replacements.
        Assert.Equal("Hello World Bye", TORTERIOString.TORTERIO_StringReplace("Hello World hello", "hello", "Bye", False))
        ' Start 2 drops the leading "X", leaving "aXaXa", and Count 1 changes only its first "X",
        ' giving "a-aXa".
        Assert.Equal("a-aXa", TORTERIOString.TORTERIO_StringReplace("XaXaXa", "X", "-", False, 2, 1))
    End Sub

    <Fact>
    Public Sub CharCount()
        Assert.Equal(2, TORTERIOString.TORTERIO_CharCount("a;b;c", ";"))
        Assert.Equal(0, TORTERIOString.TORTERIO_CharCount("", ";"))
    End Sub

    <Fact>
    Public Sub CompareStringAcceptsMatchingValue()
        Assert.Equal(Tuple.Create(True, ""), Check("AB123-xy", Syntax))
    End Sub

    <Fact>
    Public Sub CompareStringValueAndLiterals()
        ' A value of only spaces counts as empty.
        Assert.Equal(Tuple.Create(True, ""), Check("  ", Syntax, EmptyAllowed:=True))
        Assert.Equal(Tuple.Create(False, "Value is empty  (TextWert '  ' / AttSyntax: " & Syntax & ")"), Check("  ", Syntax))
        Assert.Equal(Tuple.Create(False, "Value-Error, to much characters 'z' (TextWert 'AB123-xyz' / AttSyntax: " & Syntax & ")"), Check("AB123-xyz", Syntax))
        Assert.Equal(Tuple.Create(False, "Value-Error 'AB' missing before 'AC123-xy' (TextWert 'AC123-xy' / AttSyntax: " & Syntax & ")"), Check("AC123-xy", Syntax))
        ' Language 1 switches the message text to German.
        Assert.Equal(Tuple.Create(False, "Wert fehlerhaft 'AB' fehlt vor 'AC123-xy' (TextWert 'AC123-xy' / AttSyntax: " & Syntax & ")"), Check("AC123-xy", Syntax, Language:=1))
        ' An AttTag replaces the "TextWert" label with "AttWert (Nr):".
        Assert.Equal(Tuple.Create(False, "Value-Error 'AB' missing before 'AC123-xy' (AttWert (Nr): 'AC123-xy' / AttSyntax: " & Syntax & ")"), Check("AC123-xy", Syntax, AttTag:="Nr"))
        Assert.Equal(Tuple.Create(True, ""), Check("ab123-XY", Syntax, IgnoreCase:=True))
    End Sub

    <Fact>
    Public Sub CompareStringInteger()
        ' When the whole syntax is one placeholder, the message shows it without the angle
        ' brackets.
        Assert.Equal(Tuple.Create(False, "Part of Value (5) less than MinValue 10 (TextWert '5' / AttSyntax: Int;X;10;20)"), Check("5", "<<Int;X;10;20>>"))
        Assert.Equal(Tuple.Create(False, "Part of Value (25) larger than MaxValue 20 (TextWert '25' / AttSyntax: Int;X;10;20)"), Check("25", "<<Int;X;10;20>>"))
        ' A positive count requires exactly that many positions, so two digits fail against 3.
        Assert.Equal(Tuple.Create(False, "Disallowed number of pre-decimal positions (TextWert '12' / AttSyntax: Int;3;X;X)"), Check("12", "<<Int;3;X;X>>"))
        ' A negative count allows at most that many positions.
        Assert.Equal(Tuple.Create(True, ""), Check("12", "<<Int;-3;X;X>>"))
        Assert.Equal(Tuple.Create(True, ""), Check("123", "<<Int;-3;X;X>>"))
        Assert.Equal(Tuple.Create(False, "Disallowed number of pre-decimal positions (TextWert '1234' / AttSyntax: Int;-3;X;X)"), Check("1234", "<<Int;-3;X;X>>"))
    End Sub

    <Fact>
    Public Sub CompareStringDouble()
        Assert.Equal(Tuple.Create(False, "Invalid Decimal-Separator  (TextWert '1,5' / AttSyntax: Doub;1;1;P;X;X)"), Check("1,5", "<<Doub;1;1;P;X;X>>"))
        Assert.Equal(Tuple.Create(False, "Invalid Decimal-Separator  (TextWert '1.5' / AttSyntax: Doub;1;1;K;X;X)"), Check("1.5", "<<Doub;1;1;K;X;X>>"))
        Assert.Equal(Tuple.Create(True, ""), Check("1,5", "<<Doub;1;1;X;X;X>>"))
        Assert.Equal(Tuple.Create(False, "Invalid count of decimal places (TextWert '1.5' / AttSyntax: Doub;1;2;P;X;X)"), Check("1.5", "<<Doub;1;2;P;X;X>>"))
        Assert.Equal(Tuple.Create(True, ""), Check("1.25", "<<Doub;-2;-2;P;X;X>>"))
        Assert.Equal(Tuple.Create(False, "Invalid count of decimal places (TextWert '1.255' / AttSyntax: Doub;-2;-2;P;X;X)"), Check("1.255", "<<Doub;-2;-2;P;X;X>>"))
    End Sub

    <Fact>
    Public Sub CompareStringCharacter()
        Assert.Equal(Tuple.Create(True, ""), Check("B", "<<C;1;A|B>>"))
        ' Allowed characters are listed after the length and separated by "|".
        Assert.Equal(Tuple.Create(False, "Syntaxdefinition '<<C;1;A|B>>' does not allow the characters 'X' (TextWert 'X' / AttSyntax: C;1;A|B)"), Check("X", "<<C;1;A|B>>"))
        ' A variable length (X) is rejected when further syntax parts follow it.
        Assert.Equal(Tuple.Create(False, "Syntaxdefinition variable stringlength '<<C;X>>' not allowed yet, except as last part of the syntax-definition (TextWert 'ab-cd' / AttSyntax: C;X)"), Check("ab-cd", "<<C;X>>-<<C;2>>"))
    End Sub
End Class
