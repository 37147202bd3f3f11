''' <summary>
''' Kurzes Beispiel: ruft jede der fünf Funktionen einmal auf und gibt das Ergebnis aus.
''' </summary>
Module Program
    Sub Main()
        Console.WriteLine("StringPart:    " & TORTERIOString.TORTERIO_StringPart("a;b;c", 1, ";"))
        Console.WriteLine("StringPart2:   " & TORTERIOString.TORTERIO_StringPart2("a[x]b[y]c", 1, "[", "]"))
        Console.WriteLine("StringReplace: " & TORTERIOString.TORTERIO_StringReplace("Hello World hello", "hello", "Bye", True))
        Console.WriteLine("CharCount:     " & TORTERIOString.TORTERIO_CharCount("a;b;c", ";"))
        Dim errStr As String = ""
        Dim ok As Boolean = TORTERIOString.TORTERIOSyntax.compareString("AB123-xy", "AB<<Int;3;X;X>>-<<C;2>>", False, False, 0, errStr)
        Console.WriteLine("compareString: " & ok & " " & errStr)
    End Sub
End Module
