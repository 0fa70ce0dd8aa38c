Imports NumbersToText

Public Class NumbersToTextTests

    <Fact>
    Public Sub EnglishConvertToWords()
        ' With DecimalPlace 2, 1234.56 gives whole units and 56 Cents. 0.999 is expected to give
        ' ninety nine Cents: the fraction is cut to .99 and not rounded, since rounding would have
        ' made it one whole unit.
        Dim W As New NumberToWords With {.DecimalPlace = 2}
        Assert.Equal("just one thousand, two hundreds and thirty four USDs and fifty six Cents only", W.ConvertToWords(1234.56))
        Assert.Equal("just ninety nine Cents only", W.ConvertToWords(0.999))
    End Sub

    ' Also the slip where the decimal part (level -1) lost its digits.
    <Fact>
    Public Sub ArabicConvertToWords()
        Dim W As New NumberToArabicWords With {.DecimalPlace = 2}
        Assert.Equal("فقط ألفاً ومئتان وأربع وثلاثين ليرةٍ سوريةٍ وستة وخمسين قرشٍ لا غير", W.ConvertToWords(1234.56))
    End Sub

    ' Name, when given, replaces UnitName and PluralUnitName.
    <Theory>
    <InlineData(1, Irab.Fatha, False, False, "", "ليرةً سوريةً واحدة")>
    <InlineData(1, Irab.Kasra, False, False, "", "ليرةٍ سوريةٍ واحدة")>
    <InlineData(1, Irab.Damma, False, False, "", "ليرةٌ سوريةٌ واحدة")>
    <InlineData(1, Irab.Fatha, False, False, "قرش", "قرشاً واحدة")>
    <InlineData(2, Irab.Fatha, False, False, "", "ليرتانِ سوريتانِ")>
    <InlineData(3, Irab.Fatha, False, False, "", "ثلاث ليراتٍ سوريةٍ")>
    <InlineData(3, Irab.Damma, True, False, "", "ثلاث ليراتٌ سوريةٌ")>
    <InlineData(3, Irab.Fatha, True, False, "ليرات", "ثلاث ليراتٍ")>
    <InlineData(3, Irab.Fatha, False, False, "عاملين", "ثلاث عاملينَ")>
    <InlineData(1, Irab.Fatha, False, True, "الليرة سورية", "الليرةَ السوريةَ واحدة")>
    Public Sub ArabicUnitMarks(N As Double, I As Irab, IsAdjective As Boolean, AddAL As Boolean, Name As String, Expected As String)
        ' Empty prefix and suffix leave only the number and the unit in the result, unlike the
        ' defaults used at 643. Irab picks the ending that the case marks put on the unit, as the
        ' three one-unit cases show.
        Dim W As New NumberToArabicWords With {.PrefixText = "", .SuffixText = "", .Irab = I, .IsAdjective = IsAdjective, .AddAL = AddAL}
        ' Both names get the same word, so the singular and the plural forms use it alike.
        If Name <> "" Then W.UnitName = Name : W.PluralUnitName = Name
        Assert.Equal(Expected, W.ConvertToWords(N))
    End Sub

    <Theory>
    <InlineData(False, 18, "just eighteen USDs only")>
    <InlineData(False, 88, "just eighty eight USDs only")>
    <InlineData(False, 5.7, "just five USDs only")>
    <InlineData(True, 100000, "فقط مائة ألف ليرةٍ سوريةٍ لا غير")>
    <InlineData(True, 1000005, "فقط مليوناً وخمس ليراتٍ سوريةٍ لا غير")>
    <InlineData(True, -7, "سالب فقط سبع ليراتٍ سوريةٍ لا غير")>
    <InlineData(True, 20, "فقط عشرين ليرةٍ سوريةٍ لا غير")>
    Public Sub Slips(Arabic As Boolean, N As Double, Expected As String)
        ' The If can give either class to a NumberToWords variable, so NumberToArabicWords derives
        ' from NumberToWords and both convert through the same ConvertToWords.
        Dim W As NumberToWords = If(Arabic, New NumberToArabicWords, New NumberToWords)
        ' With the default DecimalPlace, 5.7 is expected to lose its fraction and read as five,
        ' not six. For -7 an extra word comes ahead of the usual Arabic prefix.
        Assert.Equal(Expected, W.ConvertToWords(N))
    End Sub

End Class
