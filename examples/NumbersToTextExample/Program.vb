Imports NumbersToText

''' <summary>
''' Prints each number on the command line in English and in Arabic words, with two decimal places.
''' </summary>
Module Program
    Sub Main(ByVal Args As String())
        Dim English As New NumberToWords With {.DecimalPlace = 2}
        Dim Arabic As New NumberToArabicWords With {.DecimalPlace = 2}
        For Each Arg As String In Args
            Console.WriteLine(Arg)
            Console.WriteLine("  " & English.ConvertToWords(Val(Arg)))
            Console.WriteLine("  " & Arabic.ConvertToWords(Val(Arg)))
        Next
    End Sub
End Module
