' Converts a Double into English words with currency names, such as "just twelve USDs and fifty
' Cents only". The public ConvertToWords(Double) splits the absolute value into a whole part and a
' fraction scaled by DecimalPlace. It words each part through ConvertToWords(UInteger), then wraps
' them with the prefix, unit names, AndText and the suffix. ConvertToWords(UInteger) cuts the
' value into three-digit groups, words each group with ThreeDigitGroupToWords on top of the
' Hundreds, Tens and SmallNumbers tables, and adds ScaleNumbers names while joining from the
' highest group down. Most members are Overridable so a subclass can swap words, and each function
' hands its exceptions to _ErrMsg.ErrMsg and returns "" or 0 instead of rethrowing.
Option Explicit On
Option Strict On
Option Infer On
Imports System.Runtime.InteropServices

''' <summary>
''' The fixed Guid gives the COM class a stable identity, and AutoDual exposes the public members
''' through a generated dual interface.
''' </summary>
<Guid("AAA00961-7605-8392-AAAA-000000000042")>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class NumberToWords
#Region "public setting"
    Public Overridable Property PrefixText As String = "just"
    Public Overridable Property SuffixText As String = "only"
    ''' <summary>
    ''' With the default 0, GetDecimalValue multiplies the fraction by 10^0 = 1 and truncates, so it
    ''' always gives 0 and no cents words appear until this is raised.
    ''' </summary>
    Public Overridable Property DecimalPlace As Integer = 0
    Public Overridable Property UnitName As String = "USD"
    Public Overridable Property PluralUnitName As String = "USDs"
    Public Overridable Property UnitPartName As String = "Cent"
    Public Overridable Property PluralUnitPartName As String = "Cents"

    Protected Overridable Property AndWord As String = "and"
    Protected Overridable Property JointText As String = ", "
    Protected Overridable Property TensAndUnitsSperator As String = " "
    Protected Overridable Property SpaceAfterAnd As Boolean = True

    ''' <summary>
    ''' With the defaults this gives " and "; when SpaceAfterAnd is False it gives " and", so the
    ''' next word follows directly.
    ''' </summary>
    Protected Overridable Function AndText() As String
        Return " " & AndWord & If(SpaceAfterAnd, " ", "")
    End Function

    ''' <summary>
    ''' Returned for an input of zero by both ConvertToWords overloads.
    ''' </summary>
    Public Overridable Property NullText As String = "null"
    Public Overridable Property NegativeText As String = "Negative"
#End Region

#Region "Number To Words (before conver to final words)"
    ''' <summary>
    ''' Index 0 to 12 comes from the table; 13 to 19 add "th" to SmallNumbers, e.g. 14 gives
    ''' "fourteenth". Any other value throws and returns "".
    ''' </summary>
    Protected Overridable Function AdjectiveSmallNumbers(Index As Byte) As String
        Try
            Static aryNumbers As String() = {"none", "first", "second", "third", "fourth", "fifth", "sixth",
                "seventh", "eighth", "ninth", "tenth", "eleventh", "twelfth"}
            Select Case Index
                Case 0 To 12
                    Return aryNumbers(Index)
                Case 13 To 19
                    Return SmallNumbers(Index) & "th"
                Case Else
                    Throw New InvalidOperationException()
            End Select
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Index 14 and 16 to 19 are built from the unit word: 14 trims "four" (no trailing t) to give
    ''' "fourteen", and 18 trims "eight" to "eigh" to give "eighteen". Indexes above 19 throw, and
    ''' the Catch turns that into "".
    ''' </summary>
    Protected Overridable Function SmallNumbers(Index As Byte) As String
        Try
            Static aryNumbers As String() =
                {"zero", "one", "two", "three", "four", "five", "six", "seven", "eight",
                "nine", "ten", "eleven", "twelve", "thirteen", "fourteen", "fifteen"}
            Select Case Index
                Case 0 To 13, 15
                    Return aryNumbers(Index)
                Case 14, 16 To 19
                    Return aryNumbers(Index - 10).TrimEnd("t"c) & "teen"
                Case Else
                    Throw New InvalidOperationException()
            End Select
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return ""
        End Try
    End Function

    Protected Overridable Function Tens(Index As Byte) As String
        Try
            Static aryNumbers As String() =
                {"", "ten", "twenty", "thirty", "forty", "fifty"}
            Select Case Index
                Case 1 To 5
                    Return aryNumbers(Index)
                Case 6 To 9
                    ' The trailing t is dropped before "ty", so 8 gives "eigh" & "ty" = "eighty"
                    ' and 6 gives "sixty".
                    Return SmallNumbers(Index).TrimEnd("t"c) & "ty"
                Case Else
                    ' Only index 0 reaches this test in practice and yields "", because
                    ' GetUpperBound is 5. Indexes of 10 or more throw and return "".
                    If Index >= 0 AndAlso Index < aryNumbers.GetUpperBound(0) Then
                        Return aryNumbers(Index)
                    End If
                    Throw New InvalidOperationException
            End Select
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Counts above one get the plural word, so 3 gives "three hundreds". An index of 0 or above 9
    ''' throws and returns "".
    ''' </summary>
    Protected Overridable Function Hundreds(Index As Byte) As String
        Try
            Select Case Index
                Case 1
                    Return SmallNumbers(Index) & " hundred"
                Case 2 To 9
                    Return SmallNumbers(Index) & " hundreds"
                Case Else
                    Throw New InvalidOperationException
            End Select
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The index is the group level, so 1 gives "thousand" and 2 gives "million". An index past the
    ''' table raises IndexOutOfRangeException, which the Catch turns into "".
    ''' </summary>
    Protected Overridable Function ScaleNumbers(GroupLevel As Byte) As String
        Try
            Static aryNumbers As String() =
                 {"hundred", "thousand", "million",
                    "billion", "trillion", "quadrillion",
                    "quintillion", "sextillian", "septillion",
                    "octillion", "nonillion", "decillion",
                    "undecillion", "duodecillion", "tredecillion",
                    "quattuordecillion", "quindecillion", "sexdecillion",
                    "septendecillion", "octodecillion", "novemdecillion",
                    "vigintillion", "unvigintillion", "duovigintillion"}
            If GroupLevel < 0 Then Throw New InvalidOperationException
            Return aryNumbers(GroupLevel)
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The value is divided by 1000^GroupLevel, and the remainder modulo 10^Digits is truncated.
    ''' For example, 1234567 at level 1 gives 1234.567 Mod 1000 = 234.567, which becomes 234. Level
    ''' -1 skips the division and limits Digits to DecimalPlace.
    ''' </summary>
    Protected Function GetDigitsFromNumber(Number As Double,
                                      GroupLevel As Integer,
                                      Optional Digits As Integer = 3) As UInteger
        Try
            If Number < 0 Then Number = Math.Abs(Number)
            If GroupLevel = -1 AndAlso DecimalPlace < Digits Then Digits = DecimalPlace
            Return CUInt(Math.Truncate(Number / (10 ^ (3 * Math.Max(GroupLevel, 0))) Mod (10 ^ Digits)))
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return 0 'should not run this line
        End Try
    End Function

    ''' <summary>
    ''' True when lower groups hold nonzero digits. For example, 1500 at level 1 gives 1.5, which is
    ''' True, and 2000 gives 2, which is False.
    ''' </summary>
    Protected Function GetHasRemainingNumber(Number As UInteger, GroupLevel As Integer) As Boolean
        Try
            If GroupLevel <= 0 Then Return False
            Dim aNumber = Number / 10 ^ (3 * GroupLevel)
            Return Math.Truncate(aNumber) <> aNumber
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Both 0 and 1 take the singular name, and every other count takes the plural. For example, 2
    ''' gives PluralUnitName.
    ''' </summary>
    Protected Overridable Function GetUnit(Number As UInteger, ForDecimalPart As Boolean) As String
        Try
            If ForDecimalPart Then
                Select Case Number
                    Case 0, 1
                        Return UnitPartName
                    Case Else
                        Return PluralUnitPartName
                End Select
            Else
                Select Case Number
                    Case 0, 1
                        Return UnitName
                    Case Else
                        Return PluralUnitName
                End Select
            End If
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Extracts the digits of the requested group from the full value and words them through the
    ''' single-argument overload.
    ''' </summary>
    Protected Overridable Function ThreeDigitGroupToWords(OriginalInteger As UInteger,
                                                GroupLevel As Integer) As String
        Try
            Return ThreeDigitGroupToWords(GetDigitsFromNumber(OriginalInteger, GroupLevel))
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' For example, 115 gives "one hundred" + AndText + "fifteen". 342 gives "three hundreds and
    ''' forty" + TensAndUnitsSperator + "two". Zero gives "", and a value of 1000 or more throws and
    ''' returns "".
    ''' </summary>
    Protected Overridable Function ThreeDigitGroupToWords(
                      ThreeDigitNumber As UInteger) As String
        Try
            If ThreeDigitNumber = 0 Then Return ""
            If ThreeDigitNumber >= 1000 Then Throw New InvalidOperationException

            Dim aResult As String = ""
            Dim hundredPart = CByte(ThreeDigitNumber \ 100)
            Dim lastTwoDigits = CByte(ThreeDigitNumber Mod 100)

            If hundredPart <> 0 Then
                aResult = Hundreds(hundredPart)
                If lastTwoDigits <> 0 Then aResult &= AndText()
            End If

            ' Computed for every value but used only in the branch above 19, because 1 to 19 come
            ' whole from SmallNumbers.
            Dim tensIndex As Byte = CByte(lastTwoDigits \ 10)
            If lastTwoDigits > 19 Then
                Dim unitsIndex As Byte = CByte(lastTwoDigits Mod 10)
                aResult &= Tens(tensIndex)
                If unitsIndex > 0 Then
                    aResult &= TensAndUnitsSperator & SmallNumbers(unitsIndex)
                End If
            ElseIf lastTwoDigits > 0 Then
                aResult &= SmallNumbers(lastTwoDigits)
            End If

            Return aResult
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Groups come out least significant first, so 1002003 gives {3, 2, 1}. Zero gives an empty
    ''' array.
    ''' </summary>
    Protected Overridable Function SpiltToThreeDigitNumbers(
                    Number As UInteger) As UInteger()
        Try
            Dim aResult As List(Of UInteger) = New List(Of UInteger)
            While Number > 0
                Dim aThreeDigitNumber = Number Mod 1000UI
                Number \= 1000UI
                aResult.Add(aThreeDigitNumber)
            End While
            Return aResult.ToArray
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Yields floor(log10(n + 1) / 3). For example, 1000 gives 1.0001, which becomes 1, and 99
    ''' gives 0.67, which becomes 0.
    ''' </summary>
    Protected Function GetMaxGroupNumber(n As UInteger) As Byte
        Return CByte(Math.Truncate(Math.Log10(CDbl(n) + 1) / 3))
    End Function

    Protected Overridable Function ConvertToWords(Number As UInteger) As String
        Try
            If Number = 0 Then Return NullText
            Dim threeDigitGroupNumbers = Me.SpiltToThreeDigitNumbers(Number)
            ' AddressOf binds to the one-argument ThreeDigitGroupToWords overload, because only
            ' that one matches Converter(Of UInteger, String).
            Dim aryWords As String() = Array.ConvertAll(Of UInteger, String)(threeDigitGroupNumbers, AddressOf ThreeDigitGroupToWords)
            Dim aBuilder As String = ""

            ' The array index is the group level, and it doubles as the ScaleNumbers index.
            ' All-zero groups are skipped, so they get no words and no scale name.
            For index As Integer = threeDigitGroupNumbers.Length - 1 To 0 Step -1
                If threeDigitGroupNumbers(index) = 0 Then Continue For
                If index > 0 Then
                    aryWords(index) &= " " & ScaleNumbers(CByte(index))
                End If

                ' A group between 1 and 99 is joined with AndText and any other group with
                ' JointText. For example, 1002003 gives "one million and two thousand and three",
                ' and 1250 gives "one thousand, two hundreds and fifty".
                If Not String.IsNullOrEmpty(aBuilder) Then
                    If threeDigitGroupNumbers(index) < 100 AndAlso threeDigitGroupNumbers(index) > 0 Then
                        aBuilder &= AndText()
                    Else
                        aBuilder &= JointText
                    End If
                End If
                aBuilder &= aryWords(index)
            Next

            Return aBuilder
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return ""
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Scales the fraction by DecimalPlace and cuts off the rest, as GetIntergerValue does, e.g.
    ''' 0.25 with DecimalPlace 2 gives 25 and 0.999 gives 99.
    ''' </summary>
    Protected Function GetDecimalValue(Number As Double) As UInteger
        Return CUInt(Math.Truncate((CDec(Math.Abs(Number)) Mod 1) * CDec(10 ^ DecimalPlace)))
    End Function

    ''' <summary>
    ''' Truncates the absolute value, so 12.9 gives 12. Values beyond the UInteger range make CUInt
    ''' throw, and the caller's Catch then returns "".
    ''' </summary>
    Protected Function GetIntergerValue(Number As Double) As UInteger
        Return CUInt(Math.Truncate(Math.Abs(Number)))
    End Function

    Public Overridable Function ConvertToWords(Number As Double) As String
        Try
            If Number = 0 Then Return NullText
            ' The sign is handled once here, and the positive value is recursed on, so the result
            ' reads "Negative just ... only".
            If Number < 0 Then Return NegativeText & " " & ConvertToWords(Math.Abs(Number))

            Dim NumberDecimal = GetDecimalValue(Number)
            Dim NumberInteger = GetIntergerValue(Number)

            ' For a zero fraction this returns NullText, but it is only appended when
            ' NumberDecimal > 0.
            Dim DecimalString = Me.ConvertToWords(NumberDecimal)
            Dim IntegerString As String = ""
            If NumberInteger >= 1 Then
                IntegerString = Me.ConvertToWords(NumberInteger)
            End If
            Dim s As String = ""

            ' For example, 12.5 with DecimalPlace 2 gives 12 and 50, which builds "just twelve
            ' USDs and fifty Cents only". A value such as 0.004 yields no number words, only the
            ' prefix and suffix.
            If Not String.IsNullOrEmpty(PrefixText) Then
                s &= PrefixText & " "
            End If

            If NumberInteger > 0 Then
                s &= IntegerString
                Dim UnitString = Me.GetUnit(NumberInteger, False)
                If Not String.IsNullOrEmpty(UnitString) Then
                    s &= " " & UnitString
                End If

                ' AndText separates the two parts only when both are present.
                If NumberDecimal > 0 Then s &= AndText()
            End If

            If NumberDecimal > 0 Then
                s &= DecimalString
                Dim UnitString = Me.GetUnit(NumberDecimal, True)
                If Not String.IsNullOrEmpty(UnitString) Then
                    s &= " " & UnitString
                End If
            End If

            If Not String.IsNullOrEmpty(SuffixText) Then
                s &= " " & SuffixText
            End If

            Return s
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' A is not given a second "and" when it already ends with AndText.
    ''' </summary>
    Protected Function JoinWithAnd(A As String, B As String) As String
        Try
            If String.IsNullOrEmpty(B) Then Return A
            If String.IsNullOrEmpty(A) Then Return B
            If A.EndsWith(AndText()) Then Return A & B
            Return A & AndText() & B
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Ignore returns A unchanged. No extra space is inserted after a trailing space or after
    ''' AndText.
    ''' </summary>
    Protected Function JoinWithSpace(A As String, B As String, Optional Ignore As Boolean = False) As String
        Try
            If Ignore OrElse String.IsNullOrEmpty(B) Then Return A
            If String.IsNullOrEmpty(A) Then Return B
            If A.EndsWith(" ") OrElse A.EndsWith(AndText()) Then Return A & B
            Return A & " " & B
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Joins left to right, so an empty B leaves A and C joined by a single space.
    ''' </summary>
    Protected Function JoinWithSpace(A As String, B As String, C As String) As String
        Return JoinWithSpace(JoinWithSpace(A, B), C)
    End Function

    ''' <summary>
    ''' These overrides are hidden from the COM interface. GetType is Shadows because it cannot be
    ''' overridden.
    ''' </summary>
    <ComVisible(False)>
    Public Overrides Function ToString() As String
        Return MyBase.ToString()
    End Function

    <ComVisible(False)>
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)>
    Public Overrides Function Equals(obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    <ComVisible(False)>
    Public Shadows Function [GetType]() As Type
        Return MyBase.GetType()
    End Function

End Class
