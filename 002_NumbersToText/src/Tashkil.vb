''' <summary>
''' The case ending written on a unit name. The enum value indexes the marks in Tashkil.
''' </summary>
Public Enum Irab
    Fatha
    Kasra
    Damma
End Enum

''' <summary>
''' GetUnit refines Plural into the last three by the ending of the name.
''' </summary>
Public Enum Singularity
    Singular
    Dual
    Plural
    RegularFemalePlural
    RegularMalePlural
    IrregularPlural
End Enum

Module Tashkil

    ''' <summary>
    ''' Puts ال before each word that lacks it, so ليرة سورية gives الليرة السورية.
    ''' </summary>
    Public Function AddAlToUnit(ByVal Unit As String) As String
        Try
            If String.IsNullOrEmpty(Unit) Then Return Unit
            Dim Words As String() = Unit.Split(" "c)
            For i As Integer = 0 To Words.Length - 1
                If Words(i) <> "" AndAlso Not Words(i).StartsWith("ال") Then Words(i) = "ال" & Words(i)
            Next
            AddAlToUnit = String.Join(" ", Words)
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            AddAlToUnit = ""
        End Try
    End Function

    ''' <summary>
    ''' Writes the ending of vIrab on the last letter of each word, replacing any mark already there.
    ''' With Tanween the nunated mark is used, except on a word with ال; fathatan takes an alif unless
    ''' the word ends in ة, ى or ا, as in ألفاً. The ن of a dual takes kasra and that of a ون/ين plural
    ''' fatha, never nunated, and an ات plural takes kasra in place of fatha.
    ''' </summary>
    Public Function ShakKelLastCharOfPhrase(ByVal Phrase As String, _
                                            ByVal vIrab As Irab, _
                                            ByVal Tanween As Boolean, _
                                            ByVal vSingularity As Singularity) As String
        Try
            ' Fatha, Kasra, Damma as short vowels, then the same three nunated.
            Static Marks As Char() = {ChrW(&H64E), ChrW(&H650), ChrW(&H64F), ChrW(&H64B), ChrW(&H64D), ChrW(&H64C)}
            If String.IsNullOrEmpty(Phrase) Then Return Phrase
            Dim Words As String() = Phrase.Split(" "c)
            For i As Integer = 0 To Words.Length - 1
                Dim Word As String = Words(i).TrimEnd(Marks)
                If Word = "" Then Continue For
                Dim Mark As Irab = vIrab
                Dim Nunated As Boolean = Tanween AndAlso Not Word.StartsWith("ال")
                Select Case vSingularity
                    Case Singularity.Dual : Mark = [Irab].Kasra : Nunated = False
                    Case Singularity.RegularMalePlural : Mark = [Irab].Fatha : Nunated = False
                    Case Singularity.RegularFemalePlural : If Mark = [Irab].Fatha Then Mark = [Irab].Kasra
                End Select
                If Nunated AndAlso Mark = [Irab].Fatha AndAlso "ةىا".IndexOf(Word.Chars(Word.Length - 1)) < 0 Then Word &= "ا"
                Words(i) = Word & Marks(If(Nunated, 3, 0) + Mark)
            Next
            ShakKelLastCharOfPhrase = String.Join(" ", Words)
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            ShakKelLastCharOfPhrase = ""
        End Try
    End Function

End Module
