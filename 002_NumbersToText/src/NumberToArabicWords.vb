' Spells a number as Arabic words for an amount of money with a unit and a sub-unit, by filling in
' the word tables and group logic that NumberToWords expects. ConvertToWords(Double) adds the
' negative, prefix and suffix texts and splits the value into an integer part and a decimal part.
' It hands the integer part to ConvertToWords(UInt32), which walks the three-digit groups from the
' highest level down and joins the text that ThreeDigitGroupToWords returns for each group. A
' group's text is built from a count word chosen by grammatical gender, a scale word in singular,
' dual or plural form from the ScaleNumbers family, and the unit name from GetUnit. The properties
' set in the constructor steer every one of these choices and can be changed before a conversion.
' Each method passes its exceptions to _ErrMsg.ErrMsg and returns an empty string instead of
' raising them.
Imports System.Runtime.InteropServices

''' <summary>
''' These two attributes expose the class to COM clients under a fixed class identifier, with a dual
''' interface built from its public members.
''' </summary>
<Guid("AAA00961-7605-8392-AAAA-000000000044")> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class NumberToArabicWords
    Inherits NumberToWords

    ''' <summary>
    ''' Sets the defaults: a feminine main unit, the Fatha case ending, and the currency and joining
    ''' words. UnitPartIsFemale, AddAL and IsAdjective stay False, and DecimalPlace stays 0, so by
    ''' default the decimal part is spelled as a single group with the sub-unit names.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        UnitIsFemale = True
        ' The brackets name the enum type Irab, as distinct from the property of the same name
        ' that is being assigned.
        Me.Irab = [Irab].Fatha
        DualUnitName = "ليرتان سوريتان"
        DualUnitPartName = "قرشان"
        UnitName = "ليرة سورية"
        PluralUnitName = "ليرات سورية"
        UnitPartName = "قرش"
        PluralUnitPartName = "قروش"
        PrefixText = "فقط"
        SuffixText = "لا غير"
        NullText = "لا شيء"
        NegativeText = "سالب"
        AndWord = "و"
        JointText = " و"
        TensAndUnitsSperator = " و"
        SpaceAfterAnd = False
    End Sub

    ''' <summary>
    ''' Backing fields for the properties below; the constructor fills most of them.
    ''' </summary>
    Dim _UnitIsFemale As Boolean
    Dim _UnitPartIsFemale As Boolean
    Dim _Irab As [Irab]
    Dim _DualUnitName As String
    Dim _DualUnitPartName As String
    Dim _UnitName As String
    Dim _PluralUnitName As String
    Dim _UnitPartName As String
    Dim _PluralUnitPartName As String
    Dim _PrefixText As String
    Dim _SuffixText As String
    Dim _NullText As String
    Dim _NegativeText As String
    Dim _AddAL As Boolean
    Dim _IsAdjective As Boolean
    Dim _AndWord As String
    Dim _JointText As String
    Dim _TensAndUnitsSperator As String
    Dim _SpaceAfterAnd As Boolean
    Dim _DecimalPlace As Integer

    ''' <summary>
    ''' Spells one three-digit group. GroupLevel -1 means the decimal part, which uses the sub-unit
    ''' names and UnitPartIsFemale. Level 0 is the lowest integer group, and each higher level uses
    ''' the next scale word. Number is the whole value, not just this group, because GetUnit and
    ''' GetDigitsFromNumber read it directly.
    ''' </summary>
    Protected Function ThreeDigitGroupToWords(ByVal Number As UInt32, ByVal GroupLevel As Integer) As String
        Try
            Dim Unit As String = GetUnit(Number, GroupLevel < 0)
            Dim HasRemainder As Boolean = GetHasRemainingNumber(Number, GroupLevel)
            ' AddUnit is True when the unit is not placed in this group, either because there is
            ' no unit name or because lower groups still follow. In that case the scale word takes
            ' its stand-alone far-of-unit form. When it is False, the unit comes straight after
            ' the scale word, which then takes its construct form.
            Dim AddUnit As Boolean = (String.IsNullOrEmpty(Unit) OrElse HasRemainder)
            Dim Remainder As UInt32 = GetDigitsFromNumber(Number, GroupLevel, 3)
            ' A group whose digits are all zero produces no text.
            If Remainder = 0 Then Return ""
            ' Keeps only the tens and units of the group, for example 45 for a group of 345.
            Dim Remainder99 As Byte = GetDigitsFromNumber(Remainder, 0, 2)
            Dim vSingularity As Singularity
            ' Count class for the scale word: 0 (a whole hundred), 1 and 11 to 99 are singular, 2
            ' is dual, and 3 to 10 are plural, as in GetUnit.
            Select Case Remainder99
                Case 0, 1, 11 To 99
                    vSingularity = Singularity.Singular
                Case 2
                    vSingularity = Singularity.Dual
                Case Else
                    vSingularity = Singularity.Plural
            End Select
            Dim TensAndUnits As String = ""
            ' Only groups above level 0 have a scale word. Level 0 and the decimal part count the
            ' unit directly. The -1 level never reaches the Byte parameters of ScaleNumbers.
            If (GroupLevel > 0) Then
                TensAndUnits = ScaleNumbers(GroupLevel, vSingularity, AddUnit)
            End If
            If (Not AddUnit) Then
                TensAndUnits = JoinWithSpace(TensAndUnits, Unit, False)
            End If
            ' Counts at the thousands level and above always take the masculine forms. Only level
            ' 0 and the decimal part follow the configured gender of the unit.
            Dim UnitIsFemale As Boolean = False
            If (GroupLevel < 1) Then
                UnitIsFemale = If(GroupLevel < 0, UnitPartIsFemale, Me.UnitIsFemale)
            End If
            Select Case Remainder99
                ' Neither 0 nor 2 gets a count word. A whole hundred needs none, and 2 is
                ' expressed by the dual form of the scale word or unit, so 2000 is just the dual
                ' thousand word.
                Case 0, 2
                Case 1
                    ' For 1 above level 0, the singular scale word alone means one thousand or one
                    ' million. At level 0 or in the decimal part, the word for one is placed after
                    ' the unit.
                    If (GroupLevel < 1) Then
                        TensAndUnits = JoinWithSpace(TensAndUnits, SmallNumbers(Remainder99, UnitIsFemale), False)
                    End If
                Case 3 To 19
                    ' Numbers 3 to 19 put the count word before the scale word or unit.
                    ' SmallNumbers applies gender polarity, so 5 with a feminine unit uses the
                    ' masculine word.
                    TensAndUnits = JoinWithSpace(SmallNumbers(Remainder99, UnitIsFemale), TensAndUnits, False)
                Case 20 To 99
                    ' For 45, Units is 5 and TensDigit is 4. The units word comes first and is
                    ' joined to the tens word with the and-word.
                    Dim Units As Byte = Remainder99 Mod 10
                    Dim TensDigit As Byte = Remainder99 \ 10
                    Dim UnitsTensText As String = If(Units = 0, "", SmallNumbers(Units, UnitIsFemale))
                    UnitsTensText = JoinWithAnd(UnitsTensText, Me.Tens(TensDigit))
                    TensAndUnits = JoinWithSpace(UnitsTensText, TensAndUnits, False)
            End Select
            Dim HundredsDigit As Byte = Remainder \ 100
            Dim Hundreds As String = ""
            If HundredsDigit > 0 Then
                ' Two hundred uses the dual hundred word instead of Hundreds(2). With the default
                ' Fatha, 245 gets the form ending in ن because tens follow. A bare 200 with the
                ' unit right after gets the construct form without ن.
                If HundredsDigit = 2 Then
                    Dim AddUnitDual As Boolean = ((Remainder99 <> 0) OrElse (AddUnit))
                    Hundreds = Me.ScaleNumbers(0, Singularity.Dual, AddUnitDual)
                Else
                    Hundreds = Me.Hundreds(HundredsDigit)
                End If
                ' AndText comes from the base class and links the hundreds to the tens and units
                ' that follow them.
                If Remainder99 > 0 Then Hundreds &= Me.AndText
            End If
            ThreeDigitGroupToWords = JoinWithSpace(Hundreds, TensAndUnits, False)
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            ThreeDigitGroupToWords = ""
        End Try
    End Function

    ''' <summary>
    ''' Zero gives NullText straight away. Otherwise the loop starts at the highest group level and
    ''' steps down. It stops as soon as GetHasRemainingNumber reports nothing below the current
    ''' level, or level 0 has been spelled, so trailing zero groups are never visited.
    ''' </summary>
    Protected Overrides Function ConvertToWords(ByVal Number As UInt32) As String
        Try
            If Number = 0 Then Return NullText

            Dim GroupLevel As Byte = GetMaxGroupNumber(Number)
            Dim Words As String = ""

            Do
                Dim HasRemainder As Boolean = GetHasRemainingNumber(Number, GroupLevel)
                Words = JoinWithAnd(Words, Me.ThreeDigitGroupToWords(Number, GroupLevel))
                If (Not HasRemainder) OrElse GroupLevel = 0 Then Exit Do
                GroupLevel -= 1
            Loop
            ConvertToWords = Words
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            ConvertToWords = ""
        End Try
    End Function

    ''' <summary>
    ''' A negative value yields NegativeText, then the complete conversion of its absolute value,
    ''' prefix and suffix included. When the integer part is 0, the result is the prefix followed by
    ''' the decimal words, with no and-word between them.
    ''' </summary>
    Public Overrides Function ConvertToWords(ByVal Number As Double) As String
        Try
            If Number = 0 Then Return NullText
            If Number < 0 Then Return NegativeText & " " & ConvertToWords(Math.Abs(Number))
            Dim IntegerPart As UInt32 = GetIntergerValue(Number)
            Dim Words As String = ""
            If (Not String.IsNullOrEmpty(PrefixText)) Then Words &= PrefixText & " "
            If (IntegerPart > 0) Then
                ' IntegerPart is a UInt32, so this call binds to the UInt32 overload, which adds
                ' no prefix, suffix or sign.
                Words &= Me.ConvertToWords(IntegerPart)
            End If

            Dim DecimalPart As UInt32 = GetDecimalValue(Number)
            If DecimalPart > 0 Then
                If (IntegerPart > 0) Then Words &= Me.AndText
                Dim DecimalPartWords As String = ""
                ' With fewer than 4 decimal places, the decimal value is spelled as one group at
                ' level -1, so it takes the sub-unit names and gender. With 4 or more places, the
                ' value can exceed three digits and goes through the full group loop instead.
                If DecimalPlace < 4 Then
                    DecimalPartWords = ThreeDigitGroupToWords(DecimalPart, -1)
                Else
                    DecimalPartWords = Me.ConvertToWords(DecimalPart)
                End If
                Words &= DecimalPartWords
            End If
            If (Not String.IsNullOrEmpty(SuffixText)) Then Words &= " " & SuffixText
            ConvertToWords = Words
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            ConvertToWords = ""
        End Try
    End Function

    Public Overridable Property UnitIsFemale() As Boolean
        Get
            Return _UnitIsFemale
        End Get
        Set(ByVal value As Boolean)
            _UnitIsFemale = value
        End Set
    End Property

    Public Overridable Property UnitPartIsFemale() As Boolean
        Get
            Return _UnitPartIsFemale
        End Get
        Set(ByVal value As Boolean)
            _UnitPartIsFemale = value
        End Set
    End Property

    Public Overridable Property Irab() As [Irab]
        Get
            Return _Irab
        End Get
        Set(ByVal value As [Irab])
            _Irab = value
        End Set
    End Property

    Public Overridable Property DualUnitName() As String
        Get
            Return _DualUnitName
        End Get
        Set(ByVal value As String)
            _DualUnitName = value
        End Set
    End Property

    Public Overridable Property DualUnitPartName() As String
        Get
            Return _DualUnitPartName
        End Get
        Set(ByVal value As String)
            _DualUnitPartName = value
        End Set
    End Property

    Public Overrides Property UnitName() As String
        Get
            Return _UnitName
        End Get
        Set(ByVal value As String)
            _UnitName = value
        End Set
    End Property

    Public Overrides Property PluralUnitName() As String
        Get
            Return _PluralUnitName
        End Get
        Set(ByVal value As String)
            _PluralUnitName = value
        End Set
    End Property

    Public Overrides Property UnitPartName() As String
        Get
            Return _UnitPartName
        End Get
        Set(ByVal value As String)
            _UnitPartName = value
        End Set
    End Property

    Public Overrides Property PluralUnitPartName() As String
        Get
            Return _PluralUnitPartName
        End Get
        Set(ByVal value As String)
            _PluralUnitPartName = value
        End Set
    End Property
    Public Overrides Property PrefixText() As String
        Get
            Return _PrefixText
        End Get
        Set(ByVal value As String)
            _PrefixText = value
        End Set
    End Property

    Public Overrides Property SuffixText() As String
        Get
            Return _SuffixText
        End Get
        Set(ByVal value As String)
            _SuffixText = value
        End Set
    End Property

    Public Overrides Property NullText() As String
        Get
            Return _NullText
        End Get
        Set(ByVal value As String)
            _NullText = value
        End Set
    End Property

    Public Overrides Property NegativeText() As String
        Get
            Return _NegativeText
        End Get
        Set(ByVal value As String)
            _NegativeText = value
        End Set
    End Property

    Public Overridable Property AddAL() As Boolean
        Get
            Return _AddAL
        End Get
        Set(ByVal value As Boolean)
            _AddAL = value
        End Set
    End Property

    Public Overridable Property IsAdjective() As Boolean
        Get
            Return _IsAdjective
        End Get
        Set(ByVal value As Boolean)
            _IsAdjective = value
        End Set
    End Property

    Protected Overrides Property AndWord() As String
        Get
            Return _AndWord
        End Get
        Set(ByVal value As String)
            _AndWord = value
        End Set
    End Property

    Protected Overrides Property JointText() As String
        Get
            Return _JointText
        End Get
        Set(ByVal value As String)
            _JointText = value
        End Set
    End Property

    Protected Overrides Property TensAndUnitsSperator() As String
        Get
            Return _TensAndUnitsSperator
        End Get
        Set(ByVal value As String)
            _TensAndUnitsSperator = value
        End Set
    End Property

    Protected Overrides Property SpaceAfterAnd() As Boolean
        Get
            Return _SpaceAfterAnd
        End Get
        Set(ByVal value As Boolean)
            _SpaceAfterAnd = value
        End Set
    End Property

    Public Overrides Property DecimalPlace() As Integer
        Get
            Return _DecimalPlace
        End Get
        Set(ByVal value As Integer)
            _DecimalPlace = value
        End Set
    End Property

#Region " ScaleNumbers "
    ''' <summary>
    ''' Returns the singular scale word by level: 0 for hundred, 1 for thousand, 2 for million, and
    ''' so on up to level 7. A UInt32 of at most 4,294,967,295 only reaches level 3. A level outside
    ''' the table throws, which the Catch turns into an empty string.
    ''' </summary>
    Protected Overrides Function ScaleNumbers(ByVal GroupLevel As Byte) As String
        Try
            Static aryNumbers As String() = _
                            New String() {"مائة", "ألف", "مليونَ", _
                                           "مليار", "تريليون", "كوادريليون", _
                                           "كوينتليون", "سكستيليون"}
            Select Case GroupLevel
                Case 0 To aryNumbers.Length - 1
                    ScaleNumbers = aryNumbers(GroupLevel)
                Case Else
                    Throw New InvalidOperationException()
            End Select
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            ScaleNumbers = ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the scale word ending in alif with tanween fatha, for use when no unit follows
    ''' directly. A trailing fatha is trimmed first, because the million entry carries one and would
    ''' otherwise keep two marks.
    ''' </summary>
    Protected Function FarOfUnitScaleNumbers(ByVal GroupLevel As Byte) As String
        Try
            Select Case GroupLevel
                Case 0
                    FarOfUnitScaleNumbers = "مائةً"
                Case Else
                    FarOfUnitScaleNumbers = ScaleNumbers(GroupLevel).TrimEnd("َ"c) & "اً"
            End Select
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            FarOfUnitScaleNumbers = ""
        End Try
    End Function

    ''' <summary>
    ''' Builds the dual scale word. Only the Kasra case selects the ending ي; Fatha and Damma both
    ''' take ا. The hundred has its own dual stem instead of the table word plus a suffix.
    ''' </summary>
    Protected Function DualScaleNumbers(ByVal GroupLevel As Byte) As String
        Try
            If Irab = [Irab].Kasra Then
                Select Case GroupLevel
                    Case 0
                        DualScaleNumbers = "مئتي"
                    Case Else
                        DualScaleNumbers = ScaleNumbers(GroupLevel) & "ي"
                End Select
            Else
                Select Case GroupLevel
                    Case 0
                        DualScaleNumbers = "مئتا"
                    Case Else
                        DualScaleNumbers = ScaleNumbers(GroupLevel) & "ا"
                End Select
            End If
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            DualScaleNumbers = ""
        End Try
    End Function

    ''' <summary>
    ''' Adds ن to the dual word for the stand-alone form. With Kasra at level 0, this gives مئتين.
    ''' </summary>
    Protected Function FarOfUnitDualScaleNumbers(ByVal GroupLevel As Byte) As String
        FarOfUnitDualScaleNumbers = DualScaleNumbers(GroupLevel) & "ن"
    End Function

    ''' <summary>
    ''' Levels 0 to 3 have irregular plurals stored in the table. Higher levels form a regular
    ''' plural by appending ات to the singular scale word.
    ''' </summary>
    Protected Function PluralScaleNumbers(ByVal GroupLevel As Byte) As String
        Try
            Static aryNumbers As String() = _
                    New String() {"مئات", "آلاف", "ملايينَ", "بلايينَ"}
            Select Case GroupLevel
                Case 0 To 3
                    PluralScaleNumbers = aryNumbers(GroupLevel)
                Case Else
                    PluralScaleNumbers = ScaleNumbers(GroupLevel) & "ات"
            End Select
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            PluralScaleNumbers = ""
        End Try
    End Function

    ''' <summary>
    ''' Removes any trailing fatha, damma or kasra from the plural, then adds tanween kasra, so the
    ''' word never ends with two vowel marks.
    ''' </summary>
    Protected Function FarOfUnitPluralScaleNumbers(ByVal GroupLevel As Byte) As String
        Try
            FarOfUnitPluralScaleNumbers = PluralScaleNumbers(GroupLevel).TrimEnd("َ"c, "ُ"c, "ِ"c) & "ٍ"
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            FarOfUnitPluralScaleNumbers = ""
        End Try
    End Function

    ''' <summary>
    ''' Chooses one of the six scale-word forms. ThreeDigitGroupToWords passes its AddUnit flag as
    ''' IsFarOfUnit.
    ''' </summary>
    Protected Overloads Function ScaleNumbers(ByVal GroupLevel As Byte, _
                                    ByVal vSingularity As Singularity, _
                                    ByVal IsFarOfUnit As Boolean) As String
        Try
            If IsFarOfUnit Then
                Select Case vSingularity
                    Case Singularity.Singular : Return FarOfUnitScaleNumbers(GroupLevel)
                    Case Singularity.Dual : Return FarOfUnitDualScaleNumbers(GroupLevel)
                    Case Else : Return FarOfUnitPluralScaleNumbers(GroupLevel)
                End Select
            Else
                Select Case vSingularity
                    Case Singularity.Singular : Return ScaleNumbers(GroupLevel)
                    Case Singularity.Dual : Return DualScaleNumbers(GroupLevel)
                    Case Else : Return PluralScaleNumbers(GroupLevel)
                End Select
            End If
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            ScaleNumbers = ""
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Holds the base masculine words for 0 to 10. Numbers 11 and 12 are compounds with the word
    ''' for ten. Anything above 12 throws and comes back empty, so callers build 13 to 19 from two
    ''' parts.
    ''' </summary>
    Protected Function MaleSmallNumbers(ByVal Index As Byte) As String
        Try
            Static aryNumbers As String() = _
                            New String() {"صفر", "واحد", "اثنان", "ثلاث", _
                                           "أربع", "خمس", "ست", "سبع", _
                                           "ثمان", "تسع", "عشر"}
            Select Case Index
                Case 0 To 10
                    MaleSmallNumbers = aryNumbers(Index)
                Case 11
                    MaleSmallNumbers = "أحد " & aryNumbers(10)
                Case 12
                    MaleSmallNumbers = "إثنا " & aryNumbers(10)
                Case Else
                    Throw New InvalidOperationException()
            End Select
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            MaleSmallNumbers = ""
        End Try
    End Function

    ''' <summary>
    ''' Derives the feminine word from the masculine one by adding ة, or ية for 8. Numbers 2, 11 and
    ''' 12 have their own first words, and 11 and 12 reuse the feminine ten through recursion.
    ''' </summary>
    Protected Function FemaleSmallNumbers(ByVal Index As Byte) As String
        Try
            Select Case Index
                Case 0
                    FemaleSmallNumbers = MaleSmallNumbers(Index)
                Case 2
                    FemaleSmallNumbers = "إثنتان"
                Case 8
                    FemaleSmallNumbers = MaleSmallNumbers(Index) & "ية"
                Case 1, 3 To 7, 9 To 10
                    FemaleSmallNumbers = MaleSmallNumbers(Index) & "ة"
                Case 11
                    FemaleSmallNumbers = "إحدى " & FemaleSmallNumbers(10)
                Case 12
                    FemaleSmallNumbers = "إثنتا " & FemaleSmallNumbers(10)
                Case Else
                    Throw New InvalidOperationException
            End Select
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            FemaleSmallNumbers = ""
        End Try
    End Function

    ''' <summary>
    ''' Counting a masculine unit: 1, 2, 11 and 12 agree with the unit, while 3 to 10 take the
    ''' opposite, feminine form. For 13 to 19, the units digit is feminine and the ten is masculine,
    ''' so 13 becomes FemaleSmallNumbers(3), a space, then MaleSmallNumbers(10).
    ''' </summary>
    Protected Function SmallNumbers4MaleUnit(ByVal Index As Byte) As String
        Try
            Select Case Index
                Case 0, 1, 2, 11, 12
                    SmallNumbers4MaleUnit = MaleSmallNumbers(Index)
                Case 3 To 10
                    SmallNumbers4MaleUnit = FemaleSmallNumbers(Index)
                Case 13 To 19
                    SmallNumbers4MaleUnit = FemaleSmallNumbers(Index - 10) & " " & MaleSmallNumbers(10)
                Case Else
                    Throw New InvalidOperationException
            End Select
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            SmallNumbers4MaleUnit = ""
        End Try
    End Function

    ''' <summary>
    ''' This is the mirror of SmallNumbers4MaleUnit for a feminine unit. Zero has a single form, so
    ''' it shares the masculine word.
    ''' </summary>
    Protected Function SmallNumbers4FemaleUnit(ByVal Index As Byte) As String
        Try
            Select Case Index
                Case 1, 2, 11, 12
                    SmallNumbers4FemaleUnit = FemaleSmallNumbers(Index)
                Case 0, 3 To 10
                    SmallNumbers4FemaleUnit = MaleSmallNumbers(Index)
                Case 13 To 19
                    SmallNumbers4FemaleUnit = MaleSmallNumbers(Index - 10) & " " & FemaleSmallNumbers(10)
                Case Else
                    Throw New InvalidOperationException
            End Select
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            SmallNumbers4FemaleUnit = ""
        End Try
    End Function

    ''' <summary>
    ''' Sends the call to the polarity table that matches the gender of the counted unit.
    ''' </summary>
    Protected Function SmallNumbers(ByVal Index As Byte, ByVal vUnitIsFemale As Boolean) As String
        Try
            If vUnitIsFemale Then Return SmallNumbers4FemaleUnit(Index) Else Return SmallNumbers4MaleUnit(Index)
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            SmallNumbers = ""
        End Try
    End Function

    ''' <summary>
    ''' Applies the same gender rule that ThreeDigitGroupToWords uses inline. The decimal part
    ''' follows UnitPartIsFemale, level 0 follows UnitIsFemale, and every higher level is masculine.
    ''' </summary>
    Protected Function GetCurrentUnitIsFemale(ByVal Index As Byte, _
                                  ByVal GroupLevel As Byte, _
                                  ByVal ForDecimalPart As Boolean) As Boolean
        Try
            If ForDecimalPart Then
                Return Me.UnitPartIsFemale
            Else
                If GroupLevel = 0 Then
                    Return Me.UnitIsFemale
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            GetCurrentUnitIsFemale = False
        End Try
    End Function

    ''' <summary>
    ''' Returns ordinal words. Index 0 gives an empty string, 1 to 11 come from the table, and 12 to
    ''' 19 join an ordinal stem to the word for ten, so 15 becomes aryNumbers(5) followed by the ten
    ''' word.
    ''' </summary>
    Protected Overrides Function AdjectiveSmallNumbers(ByVal Index As Byte) As String

        Try
            Static aryNumbers As String() = {"", "أول", "ثاني", "ثالث", "رابع", "خامس", "سادس", "سابع", _
                                              "ثامن", "تاسع", "عاشر", "حادي عشر"}
            Select Case Index
                Case 0 To 11 : Return aryNumbers(Index)
                Case 12 To 19 : Return aryNumbers(Index - 10) & " عشر"
                Case Else : Throw New InvalidOperationException
            End Select
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' The tens suffix depends on Irab: Damma gives ون, and any other case gives ين. Index 1 is the
    ''' bare word for ten, 2 adds the suffix to that ten word, and 3 to 9 add it to the digit word.
    ''' With the default Fatha, 40 becomes MaleSmallNumbers(4) followed by ين.
    ''' </summary>
    Protected Overrides Function Tens(ByVal Index As Byte) As String
        Try
            Dim Suffix As String = ""
            If Irab = [Irab].Damma Then Suffix = "ون" Else Suffix = "ين"

            Select Case Index
                Case 1
                    Return MaleSmallNumbers(10)
                Case 2
                    Return MaleSmallNumbers(10) & Suffix
                Case 3 To 9
                    Return MaleSmallNumbers(Index) & Suffix
                Case Else
                    Throw New InvalidOperationException
            End Select
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Numbers 3 to 9 fuse the masculine digit word with the hundred word, with no space between
    ''' them. Index 0 throws, but ThreeDigitGroupToWords only calls this method for a non-zero
    ''' hundreds digit other than 2.
    ''' </summary>
    Protected Overrides Function Hundreds(ByVal Index As Byte) As String
        Try
            Static aryNumbers As String() = {"", "مائة", "مئتان"}
            Select Case Index
                Case 1, 2 : Return aryNumbers(Index)
                Case 3 To 9 : Return MaleSmallNumbers(Index) & aryNumbers(1)
                Case Else : Throw New InvalidOperationException
            End Select
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Chooses the unit name from Number Mod 100, using the same count classes as
    ''' ThreeDigitGroupToWords. For a higher group, Number is the whole value, so 5000 gives 0 and a
    ''' singular unit after the plural thousand word.
    ''' </summary>
    Protected Overrides Function GetUnit(ByVal Number As UInt32, ByVal ForDecimalPart As Boolean) As String

        Try

            Dim Remainder99 As UInt32 = Number Mod 100
            Dim vSingularity As Singularity
            Select Case Remainder99
                Case 0, 1, 11 To 99
                    vSingularity = Singularity.Singular
                Case 2
                    vSingularity = Singularity.Dual
                Case Else
                    vSingularity = Singularity.Plural
            End Select

            Dim vIrab As Irab
            ' Unless IsAdjective is set, only counts ending in 1 or 2 keep the configured case.
            ' Every other count forces Kasra on the unit, so 15 and 100 both take Kasra.
            If IsAdjective Then
                vIrab = Me.Irab
            Else
                Select Case Remainder99
                    Case 1, 2 : vIrab = Me.Irab
                    Case Else : vIrab = [Irab].Kasra
                End Select
            End If

            Dim Unit As String = ""
            Select Case vSingularity
                Case Singularity.Singular
                    Unit = If(ForDecimalPart, UnitPartName, UnitName)
                Case Singularity.Dual
                    Unit = If(ForDecimalPart, DualUnitPartName, DualUnitName)
                Case Else
                    Unit = If(ForDecimalPart, PluralUnitPartName, PluralUnitName)
                    ' The plural subtype comes from the final letters of the whole unit phrase.
                    ' The default plural unit name ends in neither pattern, so it is treated as
                    ' IrregularPlural.
                    If Unit.EndsWith("ات") Then
                        vSingularity = Singularity.RegularFemalePlural
                    ElseIf Unit.EndsWith("ين") OrElse Unit.EndsWith("ون") Then
                        vSingularity = Singularity.RegularMalePlural
                    Else
                        vSingularity = Singularity.IrregularPlural
                    End If
            End Select

            ' AddAL prefixes the unit through Tashkil before the last character of the phrase is
            ' marked. The mark is based on the case and count class chosen above.
            If AddAL Then Unit = Tashkil.AddAlToUnit(Unit)
            Return Tashkil.ShakKelLastCharOfPhrase(Unit, vIrab, True, vSingularity)
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            GetUnit = ""
        End Try

    End Function
End Class
