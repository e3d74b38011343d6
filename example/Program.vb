' The library's example: dotnet run --project example -- A OP B prints A OP B on one line.
Module Program
    Const Usage As String = "usage: dotnet run --project example -- A OP B, with OP one of + - * / ^ > < = <>"

    Sub Main(ByVal args() As String)
        ' Prints whatever Calculate returns, which is the usage text when the input is bad.
        Console.WriteLine(Calculate(args))
    End Sub

    Function Calculate(ByVal args() As String) As String
        ' Exactly three arguments are needed: two operands around one operator token.
        If args.Length <> 3 Then Return Usage
        Dim a As New HugeInt.HugeInt(args(0))
        Dim b As New HugeInt.HugeInt(args(2))
        Select Case args(1)
            Case "+" : Return (a + b).ToString()
            Case "-" : Return (a - b).ToString()
            Case "*" : Return (a * b).ToString()
            Case "/" : Return (a / b).ToString()
            Case "^" : Return (a ^ b).ToString()
            ' Comparisons print a Boolean, so the output is True or False.
            Case ">" : Return (a > b).ToString()
            Case "<" : Return (a < b).ToString()
            Case "=" : Return (a = b).ToString()
            Case "<>" : Return (a <> b).ToString()
            ' Any unknown operator token also falls back to the usage text.
            Case Else : Return Usage
        End Select
    End Function
End Module
