''' <summary>
''' Holds a signed integer of any length as an array of one-character decimal digit strings, most
''' significant first, plus a negative flag, and gives it arithmetic, comparison and conversion
''' operators. Most operations first copy their operands by printing them through the String
''' conversion and parsing the text back, which trims leading zeros and leaves the callers' objects
''' unchanged apart from that normalising of their digit arrays. Addition and subtraction work
''' column by column on zero-padded, reversed arrays through MakeEqualWithZero, PerformCarry and
''' Subtract. Multiplication, power and division are loops of repeated addition, multiplication and
''' subtraction. Mixed signs are rerouted between + and - with the help of unary minus.
''' </summary>
Public Class HugeInt

    ''' <summary>
    ''' One digit per entry, most significant first; PerformCarry can leave a two-digit value such
    ''' as "11" in the top entry, which still prints correctly and is split back into digits by the
    ''' next rebuild from text.
    ''' </summary>
    Protected _digits() As String
    ''' <summary>
    ''' True means negative; a zero prints without a sign even when this is set, because ToString
    ''' returns "0" before it looks at the flag.
    ''' </summary>
    Protected signed As Boolean

    Public remainder As HugeInt

    Protected Shared r As HugeInt

#Region "ctors"
    <DebuggerHidden()>
    Sub New()
        ReDim _digits(0)
        _digits(0) = "0"
    End Sub

    <DebuggerHidden()>
    Sub New(ByVal number As String)
        ' Only the text before the first "." is kept, so "-12.7" becomes signed with digits 1 and
        ' 2; the remaining characters are stored as they are, so the caller must pass decimal
        ' digits.
        Dim ar() As String = number.Split(".")
        number = ar(0)
        Dim cnt As Integer = 0
        ' Indexing the first character throws on empty text; the exception is swallowed, so ""
        ' gives an empty digit array rather than an error.
        Try
            If number(0) = "-" Then
                signed = True
                number = number.Remove(0, 1)
            End If
        Catch ex As Exception

        End Try
        ReDim _digits(number.Length - 1)

        For Each digit As String In number
            _digits(cnt) = digit
            cnt += 1
        Next
    End Sub

    <DebuggerHidden()>
    Sub New(ByVal number As Integer)
        ' Goes through the string constructor so that CStr supplies the minus sign; the
        ' temporary's array is taken over rather than copied, and the temporary is not kept.
        Dim tmp As New HugeInt(CStr(number))
        _digits = tmp._digits
        signed = tmp.signed
    End Sub

    <DebuggerHidden()>
    Sub New(ByVal number As Long)
        Dim tmp As New HugeInt(CStr(number))
        _digits = tmp._digits
        signed = tmp.signed
    End Sub
#End Region
#Region "converts"
    ''' <summary>
    ''' Unless ZeroesAtBeginning is True, leading "0" entries are cut and the shorter array is
    ''' stored back into _digits, so printing also normalises the instance.
    ''' </summary>
    Public Overloads Function ToString(Optional ByVal ZeroesAtBeginning As Boolean = False) As String
        Dim str As String = ""
        If ZeroesAtBeginning = False Then
            Dim cutTo As Integer = 0
            ' String.Join treats Nothing entries as empty, so an array holding only zeros and
            ' Nothing entries also counts as zero.
            If _digits.Length > 0 AndAlso String.Join("", _digits).Trim("0") = "" Then
                Return "0"
            End If
            ' Counts leading "0" entries up to the first other entry, which exists because the
            ' all-zero case returned above; for 0,0,4,2 cutTo ends at 2 and the copy keeps 4,2.
            For Each d As String In _digits
                If d <> "0" Then
                    Exit For
                End If
                cutTo += 1
            Next
            Dim tm(_digits.Length - cutTo - 1) As String

            Array.Copy(_digits, cutTo, tm, 0, (_digits.Length - cutTo))
            _digits = tm


        End If
        If signed Then
            str &= "-"
        End If

        For Each digit As String In _digits
            str &= digit
        Next
        Return str
    End Function

    ''' <summary>
    ''' Equal means the same printed value, so leading zeros and Nothing entries don't count.
    ''' </summary>
    Shared Shadows Function Equals(ByVal obj As Object, ByVal obj2 As Object) As Boolean
        Dim int1 As HugeInt = TryCast(obj, HugeInt)
        Dim int2 As HugeInt = TryCast(obj2, HugeInt)
        ' A signed zero compares equal to 0, because ToString returns "0" for it before any sign
        ' is added.
        If CType(int1, String) = CType(int2, String) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Each numeric source goes through CStr and the string constructor, which keeps only the text
    ''' before the first ".".
    ''' </summary>
    Overloads Shared Narrowing Operator CType(ByVal i As Integer) As HugeInt
        Return New HugeInt(CStr(i))
    End Operator
    Overloads Shared Narrowing Operator CType(ByVal i As Long) As HugeInt
        Return New HugeInt(CStr(i))
    End Operator
    Overloads Shared Narrowing Operator CType(ByVal i As ULong) As HugeInt
        Return New HugeInt(CStr(i))
    End Operator
    Overloads Shared Narrowing Operator CType(ByVal i As UInteger) As HugeInt
        Return New HugeInt(CStr(i))
    End Operator
    Overloads Shared Narrowing Operator CType(ByVal i As Decimal) As HugeInt
        Return New HugeInt(CStr(i))
    End Operator
    Overloads Shared Narrowing Operator CType(ByVal i As Double) As HugeInt
        Return New HugeInt(CStr(i))
    End Operator
    Overloads Shared Narrowing Operator CType(ByVal i As String) As HugeInt
        Return New HugeInt(i)
    End Operator

    ''' <summary>
    ''' Parses the printed text; a value outside the target range gives 0 instead of throwing, so
    ''' 2147483648 converts to Integer 0.
    ''' </summary>
    Overloads Shared Widening Operator CType(ByVal i As HugeInt) As Integer
        Try
            Return CType(i.ToString(), Integer)
        Catch ex As OverflowException
            Return 0
        End Try
    End Operator
    Overloads Shared Widening Operator CType(ByVal i As HugeInt) As Long
        Try
            Return CType(i.ToString(), Long)
        Catch ex As OverflowException
            Return 0
        End Try
    End Operator
    Overloads Shared Widening Operator CType(ByVal i As HugeInt) As ULong
        Try
            Return CType(i.ToString(), ULong)
        Catch ex As OverflowException
            Return 0
        End Try
    End Operator
    Overloads Shared Widening Operator CType(ByVal i As HugeInt) As UInteger
        Try
            Return CType(i.ToString(), UInteger)
        Catch ex As OverflowException
            Return 0
        End Try
    End Operator
    Overloads Shared Widening Operator CType(ByVal i As HugeInt) As Decimal
        Try
            Return CType(i.ToString(), Decimal)
        Catch ex As OverflowException
            ' Nothing converted to Decimal is 0, which matches the other numeric conversions.
            Return Nothing
        End Try
    End Operator
    Overloads Shared Widening Operator CType(ByVal i As HugeInt) As Double
        Try
            Return CType(i.ToString(), Double)
        Catch ex As OverflowException
            Return 0.0
        End Try
    End Operator
    ''' <summary>
    ''' The operators use this conversion to copy and normalise operands; through ToString it also
    ''' trims the source's leading zeros in place.
    ''' </summary>
    Overloads Shared Widening Operator CType(ByVal i As HugeInt) As String
        Try
            Return i.ToString()
        Catch ex As OverflowException
            Return Nothing
        End Try
    End Operator
#End Region
#Region "Operator overloads"
#Region "Plus"
    Overloads Shared Operator +(ByVal left As HugeInt, ByVal right As Object) As HugeInt
        ' Parsing the printed left operand gives a fresh trimmed copy, so the digit arrays changed
        ' below never belong to the caller's object.
        Dim int1 As New HugeInt(CType(left, String))
        ' A right operand that is not a HugeInt goes through CStr, so numbers and numeric text are
        ' accepted; an ArgumentException is wrapped with the parameter name, and any other
        ' exception is rethrown as a plain Exception with the same message.
        Dim int2 As HugeInt = TryCast(right, HugeInt)
        If int2 Is Nothing Then
            Try
                int2 = CType(CStr(right), HugeInt)
            Catch ex As ArgumentException
                Throw New Exception("Invalid RValue or Type", New ArgumentException("Invalid RValue or Type", "right"))
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End If

        int1._digits = RemoveNothing(int1._digits)
        ' Rebuilding right from its text gives a private copy, so the padding and reversing below
        ' leave the caller's object alone.
        int2 = New HugeInt(CType(int2, String))
        ' Leading zeros give both arrays the same length, so one index walks both.
        MakeEqualWithZero(int1._digits, int2._digits)
        ' Mixed signs become a subtraction of magnitudes, with unary minus yielding the signed
        ' side's magnitude: -5 + 3 is 3 - 5, and 5 + -3 is 5 - 3.
        If int1.signed And Not int2.signed Then
            Return int2 - -int1
        ElseIf Not int1.signed And int2.signed Then
            Return int1 - -int2
        Else
            ' Reversing puts the least significant digit at index 0 so the carry moves up with i.
            ' For 95 + 17 the arrays are 5,9 and 7,1: index 0 gives 12, stores 2 and carries 1;
            ' index 1 gives 9 + 1 + 1 = 11, stored whole, so the result reverses to 11,2 and
            ' prints 112.
            Array.Reverse(int1._digits)
            Array.Reverse(int2._digits)
            Dim carry As String = "0"
            For i As Integer = 0 To int1._digits.Length - 1
                Dim d As Double = Val(int1._digits(i))
                Dim e As Double = Val(int2._digits(i))
                Dim tmp As String = ""
                ' The sum is kept as text so PerformCarry can test its length; two digits add to
                ' at most 18.
                tmp = (d) + (e)
                PerformCarry(tmp, i, int1, carry)
            Next
        End If

        Array.Reverse(int1._digits)
        ' When both are negative the sum of magnitudes keeps int1's flag, so -4 + -5 gives -9.
        If int1.signed And int2.signed Then
            int1.signed = True
        End If
        ' Rebuilding from the printed text splits a two-digit top entry back into single digits
        ' and drops leading zeros.
        Return New HugeInt(CType(int1, String))
    End Operator
#End Region
#Region "Minus"
    Overloads Shared Operator -(ByVal left As HugeInt, ByVal right As Object) As HugeInt
        Dim int1 As New HugeInt(CType(left, String))
        Dim int2 As HugeInt = TryCast(right, HugeInt)
        If int2 Is Nothing Then
            Try
                int2 = CType(CStr(right), HugeInt)
            Catch ex As ArgumentException
                Throw New Exception("Invalid RValue or Type", New ArgumentException("Invalid RValue or Type", "right"))
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End If

        int1._digits = RemoveNothing(int1._digits)
        int2 = New HugeInt(CType(int2, String))
        ' Positive minus negative becomes addition: 5 - -3 is 5 + 3.
        If Not int1.signed And int2.signed Then
            Return int1 + -int2
        ElseIf Not int1.signed And Not int2.signed Then
            ' For two non-negative operands Subtract always receives the larger magnitude first,
            ' so its borrow ends within the top digit; 3 - 8 is computed as -(8 - 3).
            If int1 > int2 Then
                MakeEqualWithZero(int1._digits, int2._digits)
                int1._digits = RemoveNothing(int1._digits)
                int2._digits = RemoveNothing(int2._digits)
                ' Subtract can leave leading zeros, as 100 - 99 gives 0,0,1, and this rebuild from
                ' text removes them.
                Return New HugeInt(CType(Subtract(int1, int2), String))
            ElseIf int1 < int2 Then
                MakeEqualWithZero(int1._digits, int2._digits)
                int1._digits = RemoveNothing(int1._digits)
                int2._digits = RemoveNothing(int2._digits)
                Return -(Subtract(int2, int1))
            ElseIf int1 = int2 Then
                MakeEqualWithZero(int1._digits, int2._digits)
                int1._digits = RemoveNothing(int1._digits)
                int2._digits = RemoveNothing(int2._digits)
                Return New HugeInt("0")
            End If
        End If
        ' Negative minus positive adds magnitudes and negates, -5 - 3 being -(5 + 3); two
        ' negatives become a subtraction of magnitudes, -5 - -3 being 3 - 5.
        If int1.signed And Not int2.signed Then
            Return -(-int1 + int2)
        ElseIf int1.signed And int2.signed Then
            Return -int2 - -int1
        Else
            Return Nothing
        End If
    End Operator
#End Region
#Region "Multiply"
    Overloads Shared Operator *(ByVal left As HugeInt, ByVal right As Object) As HugeInt
        Dim int1 As New HugeInt(CType(left, String))
        Dim int2 As HugeInt = TryCast(right, HugeInt)
        If int2 Is Nothing Then
            Try
                int2 = CType(CStr(right), HugeInt)
            Catch ex As ArgumentException
                Throw New Exception("Invalid RValue or Type", New ArgumentException("Invalid RValue or Type", "right"))
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End If

        int1._digits = RemoveNothing(int1._digits)
        int2 = New HugeInt(CType(int2, String))
        ' The zero case returns early, which also keeps the counter below from starting at 0,
        ' where counting down would never reach 1.
        If int1.ToString() = "0" Or int2.ToString() = "0" Then
            Return New HugeInt("0")
        End If
        ' The result is negative exactly when one sign flag is set; the loop works on magnitudes.
        Dim negative As Boolean = int1.signed <> int2.signed
        int1.signed = False
        int2.signed = False
        ' The smaller magnitude becomes the counter because the loop runs once per unit of it, so
        ' 4 * 1000 does 3 additions rather than 999.
        If int1 < int2 Then
            Dim smaller As HugeInt = int1
            int1 = int2
            int2 = smaller
        End If

        ' temp is the addend and copy keeps an untouched version; temp is rebuilt from copy each
        ' pass, so any trimming done to it inside + does not carry into the next pass.
        Dim temp As New HugeInt(CType(int1, String))
        Dim copy As New HugeInt(CType(int1, String))
        int1._digits = RemoveNothing(int1._digits)
        int2._digits = RemoveNothing(int2._digits)
        ' Counts int2 down to 1, adding the multiplicand each pass; 3 * 4 becomes 4 * 3 after the
        ' swap and goes 8, then 12.
        Do Until int2 = "1"
            int1 += temp
            int2 -= New HugeInt("1")

            int1._digits = RemoveNothing(int1._digits)
            int2._digits = RemoveNothing(int2._digits)

            temp = New HugeInt(CType(copy, String))
            int1 = New HugeInt(CType(int1, String))
        Loop
        int2 += New HugeInt("1")
        ' The sign comes from the flag saved before the magnitudes were cleared.
        If negative Then
            int1.signed = True
        Else
            int1.signed = False
        End If
        Return int1
    End Operator
#End Region
#Region "Unary Minus"
    Overloads Shared Operator -(ByVal int As HugeInt) As HugeInt
        ' Negating clears a set flag and otherwise prepends "-", except that zero comes back
        ' unsigned; -(-7) gives 7 and -(0) gives 0.
        Dim str As String = CType(int, String).TrimStart("-")
        If int.signed Or str = "0" Then Return New HugeInt(str)
        Return New HugeInt("-" & str)
    End Operator
#End Region
#Region "Power"
    ''' <summary>
    ''' Raises to a power by repeated multiplication, doing right - 1 multiplications; 2 ^ 3 gives 2
    ''' * 2 = 4, then 4 * 2 = 8. The loop stops only when the counter reaches 1, so an exponent of 0
    ''' returns 1 early and a negative exponent is not handled.
    ''' </summary>
    Overloads Shared Operator ^(ByVal left As HugeInt, ByVal right As Object) As HugeInt
        Dim int1 As New HugeInt(CType(left, String))
        Dim int2 As HugeInt = TryCast(right, HugeInt)
        If int2 Is Nothing Then
            Try
                int2 = CType(CStr(right), HugeInt)
            Catch ex As ArgumentException
                Throw New Exception("Invalid RValue or Type", New ArgumentException("Invalid RValue or Type", "right"))
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End If

        int1._digits = RemoveNothing(int1._digits)
        ' When right is already a HugeInt, int2 is that same object, so this replaces the caller's
        ' array with one without Nothing entries; the later -= binds int2 to new objects.
        int2._digits = RemoveNothing(int2._digits)
        If int2.ToString() = "0" Then Return New HugeInt("1")
        Dim temp As New HugeInt(CType(int1, String))
        Dim copy As New HugeInt(CType(int1, String))
        Do Until int2 = "1"
            ' temp is rebuilt from copy after each pass, so every multiplication uses the original
            ' base.
            int1 *= temp
            int2 -= New HugeInt("1")

            int1._digits = RemoveNothing(int1._digits)
            int2._digits = RemoveNothing(int2._digits)

            temp = New HugeInt(CType(copy, String))
            int1 = New HugeInt(CType(int1, String))
        Loop
        int2 += New HugeInt("1")
        ' The multiplications already carry the sign and int2 ends unsigned for any exponent the
        ' loop finishes on, so int1's flag is kept; (-2) ^ 3 goes -2, 4, -8.
        If (int1.signed And Not int2.signed) Or (Not int1.signed And int2.signed) Then
            int1.signed = True
        Else
            int1.signed = False
        End If
        Return int1
    End Operator
#End Region
#Region "Greater than"
    ''' <summary>
    ''' Compares the signs first, then the digit count of the trimmed digits, then the digit text.
    ''' </summary>
    Overloads Shared Operator >(ByVal left As HugeInt, ByVal right As HugeInt) As Boolean
        ' Different signs decide at once, the side without the flag being greater, so 3 > -5
        ' returns True.
        If left.signed <> right.signed Then Return right.signed
        ' Two negatives compare their magnitudes the other way round: -2 > -7 because 7 > 2.
        If left.signed Then Return -right > -left
        ' Rebuilding from text trims leading zeros, so the length test below counts significant
        ' digits only.
        left = New HugeInt(CType(left, String))
        right = New HugeInt(CType(right, String))

        If left._digits.Length > right._digits.Length Then
            Return True
        ElseIf left._digits.Length < right._digits.Length Then
            Return False
        ElseIf left = right Then
            Return False
        ElseIf left._digits.Length = right._digits.Length Then
            ' With equal lengths, sorting the two digit texts orders them numerically; for 52 and
            ' 47 the first sorted entry is 47, which differs from left, so 52 > 47.
            Dim compare() As String
            ReDim compare(1)
            compare(0) = CType(left, String)
            compare(1) = right.ToString()
            left._digits = RemoveNothing(left._digits)
            right._digits = RemoveNothing(right._digits)
            Array.Sort(compare)
            If compare(0) = left.ToString() Then
                Return False
            Else
                Return True
            End If
        End If
    End Operator
#End Region
#Region "Less than"
    ''' <summary>
    ''' Strictly less: neither &gt; nor equal.
    ''' </summary>
    Overloads Shared Operator <(ByVal left As HugeInt, ByVal right As HugeInt) As Boolean
        If left > right Or left = right Then
            Return False
        Else
            Return True
        End If
    End Operator
#End Region
#Region "Equals"
    Overloads Shared Operator =(ByVal left As HugeInt, ByVal right As HugeInt) As Boolean
        ' Calls the shared Equals, so equality is decided by the printed text.
        Return Equals(left, right)
    End Operator
#End Region
#Region "Not Equals"
    Overloads Shared Operator <>(ByVal left As HugeInt, ByVal right As HugeInt) As Boolean
        Return Not (left = right)
    End Operator
#End Region

#Region "Divide"
    ''' <summary>
    ''' Division is repeated subtraction that returns only the quotient, truncated toward zero.
    ''' Dividing by zero, or by a right operand of larger magnitude, returns 0 instead of throwing.
    ''' </summary>
    Overloads Shared Operator /(ByVal left As HugeInt, ByVal right As HugeInt) As HugeInt
        Dim int1 As New HugeInt(CType(left, String))
        Dim quotient As New HugeInt("0")
        Dim int2 As New HugeInt(CType(right, String))
        If int2 Is Nothing Then
            Try
                int2 = right
            Catch ex As ArgumentException
                Throw New Exception("Invalid RValue or Type", New ArgumentException("Invalid RValue or Type", "right"))
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End If

        int1._digits = RemoveNothing(int1._digits)
        int2._digits = RemoveNothing(int2._digits)
        ' The quotient is negative exactly when one sign flag is set; the loop works on magnitudes.
        Dim negative As Boolean = int1.signed <> int2.signed
        int1.signed = False
        int2.signed = False
        ' After this check int1 is at least int2, so the loop below subtracts at least once.
        If int1.ToString() = "0" Or int2.ToString() = "0" Or int2 > int1 Then
            Return New HugeInt("0")
        End If
        If int1 < int2 Then
            Dim smaller As HugeInt = int1
            int1 = int2
            int2 = smaller
        End If

        Dim temp As New HugeInt(CType(int2, String))
        Dim copy As New HugeInt(CType(int2, String))
        int1._digits = RemoveNothing(int1._digits)
        int2._digits = RemoveNothing(int2._digits)
        ' An exception thrown inside the loop is swallowed, and the quotient counted up to that
        ' point is returned.
        Try
            ' Counts subtractions of the divisor while what is left is at least the divisor. For
            ' example, 7 / 2 goes 7, 5, 3, 1, giving 3.
            Do Until int1 < int2

                int1 -= temp
                quotient += New HugeInt("1")

                int1._digits = RemoveNothing(int1._digits)
                int2._digits = RemoveNothing(int2._digits)
                quotient._digits = RemoveNothing(quotient._digits)

                ' temp, int1 and quotient are rebuilt from text each pass, giving trimmed arrays
                ' for the next comparison and subtraction.
                temp = New HugeInt(CType(copy, String))
                int1 = New HugeInt(CType(int1, String))
                quotient = New HugeInt(CType(quotient, String))
            Loop
        Catch ex As Exception

        End Try
        Try
            ' The saved sign is applied to the count, so -7 / 2 gives -3.
            If negative Then
                quotient.signed = True
            Else
                quotient.signed = False
            End If
        Catch ex As Exception

        End Try


        Return quotient
    End Operator
#End Region

#End Region
#Region "Support functions"
    ''' <summary>
    ''' Left-pads the shorter array with "0" entries to the longer length and replaces it through
    ''' ByRef; equal lengths stay untouched. For 1,2,3 and 4 the second becomes 0,0,4. It returns no
    ''' value and is used only for its effect on the arguments.
    ''' </summary>
    Protected Shared Function MakeEqualWithZero(ByRef ar1() As String, ByRef ar2() As String)
        If ar1.Length > ar2.Length Then
            Dim tmpLeng As Integer
            Dim tmpAr() As String
            Dim tmpAr2() As String
            tmpLeng = (ar1.Length - ar2.Length)
            ' tmpAr gets one spare entry that stays Nothing; only its first tmpLeng entries are
            ' copied.
            ReDim tmpAr(tmpLeng)
            For i As Integer = 0 To tmpLeng - 1
                tmpAr(i) = "0"
            Next
            ReDim tmpAr2(tmpLeng + ar2.Length - 1)
            Array.Copy(tmpAr, 0, tmpAr2, 0, tmpLeng)
            Array.Copy(ar2, 0, tmpAr2, tmpLeng, ar2.Length)
            ar2 = tmpAr2
        End If

        If ar1.Length < ar2.Length Then
            Dim tmpLeng As Integer
            Dim tmpAr() As String
            Dim tmpAr2() As String
            tmpLeng = (ar2.Length - ar1.Length)
            ReDim tmpAr(tmpLeng)
            For i As Integer = 0 To tmpLeng - 1
                tmpAr(i) = "0"
            Next
            ReDim tmpAr2(tmpLeng + ar1.Length - 1)
            Array.Copy(tmpAr, 0, tmpAr2, 0, tmpLeng)
            Array.Copy(ar1, 0, tmpAr2, tmpLeng, ar1.Length)
            ar1 = tmpAr2
        End If
    End Function

    ''' <summary>
    ''' Subtracts y from x column by column, writing into x's own array and returning x; callers
    ''' pass copies with x at least y, both non-negative. After padding and reversing, carry is a
    ''' borrow flag: a digit below its partner, or equal to it while a borrow is pending, is raised
    ''' by ten by prefixing "1" and sets the borrow, while a digit above its partner clears it.
    ''' </summary>
    Protected Shared Function Subtract(ByVal x As HugeInt, ByVal y As HugeInt) As HugeInt
        Dim carry As String = "0"
        Dim tmp As String = ""
        MakeEqualWithZero(x._digits, y._digits)
        x._digits = RemoveNothing(x._digits)
        y._digits = RemoveNothing(y._digits)
        Array.Reverse(x._digits)
        Array.Reverse(y._digits)
        ' For 52 - 17 the reversed arrays are 2,5 and 7,1: 2 < 7 becomes 12 - 7 = 5 with a borrow,
        ' then the top digit gives 5 - 1 - 1 = 3, so the result reads 35.
        For i As Integer = 0 To x._digits.Length - 1
            Dim digit As Double = Val(x._digits(i))
            Dim digit2 As Double = Val(y._digits(i))
            If digit > digit2 Then
                ' At the top digit the pending borrow is taken and nothing moves further; with x
                ' at least y this digit is not negative.
                If i = x._digits.Length - 1 Then
                    tmp = ((digit) - Val(carry) - (digit2))
                    x._digits(i) = tmp
                    Continue For
                Else
                    tmp = ((digit) - Val(carry) - (digit2))
                    carry = "0"
                End If
            End If
            If digit < digit2 Then
                If i = x._digits.Length - 1 Then
                    tmp = ((digit) - Val(carry) - (digit2))
                    ' A top digit below its partner means x is smaller than y, so the flag and a
                    ' negative top entry mark that case.
                    x.signed = True
                    x._digits(i) = tmp
                    Continue For
                ElseIf carry = "0" Then
                    digit = Val("1" & digit)
                    tmp = ((digit) - Val(carry) - (digit2))
                    carry = "1"
                Else
                    digit = Val("1" & digit)
                    tmp = ((digit) - Val(carry) - (digit2))
                End If

            End If

            If digit = digit2 Then
                If i = x._digits.Length - 1 Then
                    tmp = ((digit) - Val(carry) - (digit2))
                    x._digits(i) = tmp
                    Continue For
                ElseIf carry = "0" Then
                    tmp = ((digit) - Val(carry) - digit2)
                    carry = "0"
                Else
                    If i = x._digits.Length - 1 Then
                        tmp = (digit - Val(carry) - digit2)
                    Else
                        digit = Val("1" & digit)
                        carry = "1"
                        tmp = (digit - Val(carry) - digit2)
                    End If
                End If
            End If
            x._digits(i) = tmp
        Next
        Array.Reverse(x._digits)
        Return x
    End Function

    ''' <summary>
    ''' Returns a new array without Nothing entries, keeping their order; because Visual Basic
    ''' compares Nothing equal to an empty string, "" entries are dropped too. ReDim gives the
    ''' parameter a new array, so the caller's array is unchanged.
    ''' </summary>
    Protected Shared Function RemoveNothing(ByVal ar1() As String) As String()
        Dim ar As New ArrayList
        For Each d As String In ar1
            If Not d = Nothing Then
                ar.Add(d)
            End If
        Next
        Dim ar2 As Object() = ar.ToArray()
        ReDim ar1(ar2.Length - 1)
        For i As Integer = 0 To ar2.Length - 1
            ar1(i) = CType(ar2(i), String)
        Next
        Return ar1
    End Function

    ''' <summary>
    ''' Counts the entries of the digit array, leading zeros included, by adding a HugeInt 1 per
    ''' entry, so a three-entry array gives 3.
    ''' </summary>
    Shared Function Length(ByVal int As HugeInt) As HugeInt
        Dim ln As New HugeInt("0")
        For Each m As String In int._digits
            ln += New HugeInt("1")
        Next
        Return ln
    End Function

    ''' <summary>
    ''' Writes position i of a reversed array from the column sum tmp and the incoming carry, and
    ''' sets the carry for i + 1. At the top position the full value is stored, so a column sum of
    ''' 10 with a carry stores 11.
    ''' </summary>
    Protected Shared Function PerformCarry(ByRef tmp As String, ByRef i As Integer, ByRef a As HugeInt, ByRef carry As String)
        If i = a._digits.Length - 1 Then
            a._digits(i) = Val(tmp) + Val(carry)
            carry = "0"
        Else
            ' A two-character sum such as "12" keeps its units digit and carries 1; two digits add
            ' to at most 18, so that units digit plus a carry stays a single digit.
            If tmp.Length > 1 Then
                tmp = tmp.Remove(0, 1)
                a._digits(i) = Val(tmp) + Val(carry)
                carry = "1"
            Else
                ' A single 9 plus a carry makes 10, so 0 is stored and the carry continues.
                If tmp = "9" And Not carry = "0" Then
                    Dim tmp2 As String
                    tmp2 = Val(tmp) + Val(carry)
                    tmp2 = tmp2.Remove(0, 1)
                    a._digits(i) = tmp2
                    carry = "1"
                Else
                    a._digits(i) = Val(tmp) + Val(carry)
                    carry = "0"
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns a reversed copy and leaves the argument as it was, unlike the in-place Array.Reverse
    ''' used by + and Subtract.
    ''' </summary>
    Protected Shared Function Reverse(ByVal ar() As String) As String()
        Dim tmp(ar.Length - 1) As String
        For i As Integer = 0 To ar.Length - 1
            tmp(i) = ar(i)
        Next
        Array.Reverse(tmp)
        Return tmp
    End Function
#End Region
End Class
