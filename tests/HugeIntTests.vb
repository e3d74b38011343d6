''' <summary>
''' Checks the HugeInt.HugeInt type with xUnit facts. Each fact builds values from decimal text
''' through H, then compares printed results, converted numbers or Boolean comparisons with fixed
''' expectations. Together the facts cover sign handling in each arithmetic operator, leading-zero
''' trimming, and conversions to .NET numeric types and String. They also cover the results chosen
''' for edge cases: a zero divisor, an empty string and an out-of-range cast. Most facts compare
''' strings, so a change to ToString formatting affects most of them.
''' </summary>
Public Class HugeIntTests
    ''' <summary>
    ''' Shorthand that parses decimal text into a new value, so each test reads as string literals.
    ''' </summary>
    Private Shared Function H(ByVal s As String) As HugeInt.HugeInt
        Return New HugeInt.HugeInt(s)
    End Function

    <Fact>
    Sub BuildsFromTextAndNumbersAndPrints()
        ' ToString() drops leading zeros and ToString(True) keeps them, so 0042 prints as 42 or
        ' 0042.
        Assert.Equal("42", H("0042").ToString())
        Assert.Equal("0042", H("0042").ToString(True))
        ' Text with a fractional part keeps only the whole digits, so 12.7 becomes 12.
        Assert.Equal("12", H("12.7").ToString())
        Assert.Equal("123", New HugeInt.HugeInt(123).ToString())
        Assert.Equal("-9000000000", New HugeInt.HugeInt(-9000000000L).ToString())
        Assert.Equal("0", H("000").ToString())
    End Sub

    <Fact>
    Sub EmptyTextPrintsEmptyAndActsAsZero()
        ' Empty text is expected to print as empty but add as zero, so empty plus 5 gives 5.
        Assert.Equal("", H("").ToString())
        Assert.Equal("5", (H("") + H("5")).ToString())
    End Sub

    <Fact>
    Sub ConvertsBackToNumbersAndString()
        Assert.Equal(123, CType(H("123"), Integer))
        Assert.Equal(-9000000000L, CType(H("-9000000000"), Long))
        Assert.Equal(42.0, CType(H("42"), Double))
        Assert.Equal("77", CType(H("77"), String))
        ' 99999999999 exceeds Integer.MaxValue of 2147483647, and the expected result is 0 rather
        ' than an exception.
        Assert.Equal(0, CType(H("99999999999"), Integer))
    End Sub

    <Fact>
    Sub Adds()
        ' A final carry makes the 31-digit result longer than either 30-digit operand.
        Assert.Equal("1111111110111111111011111111100", (H("123456789012345678901234567890") + H("987654321098765432109876543210")).ToString())
    End Sub

    <Fact>
    Sub Subtracts()
        Assert.Equal("35", (H("52") - H("17")).ToString())
        Assert.Equal("-35", (H("17") - H("52")).ToString())
    End Sub

    <Fact>
    Sub AddsAndSubtractsAcrossSignsAndEqualValues()
        Assert.Equal("-2", (H("-5") + H("3")).ToString())
        Assert.Equal("2", (H("5") + H("-3")).ToString())
        Assert.Equal("-8", (H("-5") + H("-3")).ToString())
        Assert.Equal("8", (H("5") - H("-3")).ToString())
        Assert.Equal("-8", (H("-5") - H("3")).ToString())
        Assert.Equal("-2", (H("-5") - H("-3")).ToString())
        Assert.Equal("0", (H("5") - H("5")).ToString())
        ' 999 + 1 carries into a new digit, so Length grows to 4; 1000 - 1 borrows away the top
        ' digit, leaving 3.
        Assert.Equal("4", HugeInt.HugeInt.Length(H("999") + H("1")).ToString())
        Assert.Equal("3", HugeInt.HugeInt.Length(H("1000") - H("1")).ToString())
    End Sub

    <Fact>
    Sub NegatesNegativeZeroAndPositive()
        Assert.Equal("5", (-H("-5")).ToString())
        Assert.Equal("0", (-H("0")).ToString())
        Assert.Equal("-5", (-H("5")).ToString())
    End Sub

    <Fact>
    Sub LeavesTheRightOperandUnchanged()
        ' Results c and e go unchecked; the asserts confirm that + and - leave b and d at 12 and
        ' 52.
        Dim b As HugeInt.HugeInt = H("12")
        Dim c As HugeInt.HugeInt = H("100") + b
        Dim d As HugeInt.HugeInt = H("52")
        Dim e As HugeInt.HugeInt = H("17") - d
        Assert.Equal("12", b.ToString())
        Assert.Equal("52", d.ToString())
    End Sub

    <Fact>
    Sub TakesAPlainNumberOnTheRight()
        ' Integer, Long and String right operands are accepted directly; any other object must
        ' throw exactly Exception, because Assert.Throws does not match derived types.
        Assert.Equal("12", (H("5") + 7).ToString())
        Assert.Equal("-2", (H("5") - 7L).ToString())
        Assert.Equal("17", (H("5") + "12").ToString())
        Assert.Equal("12", (H("4") * 3).ToString())
        Assert.Equal("81", (H("3") ^ 4).ToString())
        Assert.Throws(Of Exception)(Function() H("5") + New Object())
    End Sub

    <Fact>
    Sub Multiplies()
        Assert.Equal("5535", (H("123") * H("45")).ToString())
    End Sub

    <Fact>
    Sub MultipliesAcrossSignsAndZero()
        Assert.Equal("0", (H("5") * H("0")).ToString())
        Assert.Equal("-12", (H("-4") * H("3")).ToString())
        Assert.Equal("-12", (H("4") * H("-3")).ToString())
        Assert.Equal("12", (H("-4") * H("-3")).ToString())
    End Sub

    <Fact>
    Sub RaisesToAPower()
        ' 2^64 is one past ULong.MaxValue, so this result fits no built-in integer type.
        Assert.Equal("18446744073709551616", (H("2") ^ H("64")).ToString())
    End Sub

    <Fact>
    Sub RaisesToExponentZeroAndANegativeBase()
        ' Exponent 0 gives 1, and a negative base keeps its sign only for odd exponents: -2^3 is
        ' -8, -2^2 is 4.
        Assert.Equal("1", (H("2") ^ H("0")).ToString())
        Assert.Equal("-8", (H("-2") ^ H("3")).ToString())
        Assert.Equal("4", (H("-2") ^ H("2")).ToString())
    End Sub

    <Fact>
    Sub Divides()
        Assert.Equal("100", (H("1000") / H("10")).ToString())
        ' Dividing by zero is expected to return 0, not throw.
        Assert.Equal("0", (H("1000") / H("0")).ToString())
    End Sub

    <Fact>
    Sub DividesExactAndInexactAcrossSigns()
        Assert.Equal("14", (H("100") / H("7")).ToString())
        Assert.Equal("-3", (H("-6") / H("2")).ToString())
        Assert.Equal("-3", (H("6") / H("-2")).ToString())
        Assert.Equal("3", (H("-6") / H("-2")).ToString())
        ' -7 / 2 is -3.5; expecting -3 means the quotient truncates toward zero, not down to -4.
        Assert.Equal("-3", (H("-7") / H("2")).ToString())
    End Sub

    <Fact>
    Sub ComparesAcrossSignsEqualValuesAndLeadingZeros()
        Assert.True(H("531") > H("529"))
        Assert.False(H("529") > H("531"))
        Assert.True(H("-3") > H("-5"))
        Assert.False(H("-1000") > H("5"))
        Assert.True(H("-1000") < H("5"))
        ' 007 has three characters but value 7, so digit-count comparison must ignore leading
        ' zeros.
        Assert.False(H("007") > H("10"))
        ' Subtraction binds tighter than >, so this compares 9 with 10, a shorter value against a
        ' longer one.
        Assert.False(H("10") - H("1") > H("10"))
        Assert.False(H("5") < H("5"))
        Assert.True(H("007") = H("7"))
        Assert.True(HugeInt.HugeInt.Equals(H("007"), H("7")))
        Assert.False(H("-7") = H("7"))
        Assert.True(H("529") <> H("531"))
    End Sub

    <Fact>
    Sub CountsDigits()
        Assert.Equal("5", HugeInt.HugeInt.Length(H("12345")).ToString())
        ' Length counts digits only, so the minus sign of -12 is not counted.
        Assert.Equal("2", HugeInt.HugeInt.Length(H("-12")).ToString())
        Dim trimmed As HugeInt.HugeInt = H("0042")
        ' ToString runs first and its result is dropped; Length is then expected to be 2 for a
        ' value built from 0042.
        trimmed.ToString()
        Assert.Equal("2", HugeInt.HugeInt.Length(trimmed).ToString())
    End Sub
End Class
