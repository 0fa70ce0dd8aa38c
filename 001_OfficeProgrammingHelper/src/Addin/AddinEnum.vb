Namespace Addin
    ''' <summary>
    ''' The hosts an add-in registers with, as bits. The groups combine the bits of their members, so
    ''' (value And OfficeAddins).ToString gives the Office application's name.
    ''' </summary>
    <Flags()> _
    Public Enum Addin
        Excel = &H1
        Word = &H2
        Access = &H4
        InfoPath = &H8
        MSProject = &H10
        PowerPoint = &H20
        Publisher = &H40
        OneNote = &H80
        Outlook = &H100
        OfficeAddinsNoOutlook = Excel Or Word Or Access Or InfoPath Or MSProject Or PowerPoint Or Publisher Or OneNote
        OfficeAddins = OfficeAddinsNoOutlook Or Outlook
        Visio = &H200
        VB6 = &H400
        VBAx64Part1Andx86 = &H800
        VBAx64Part2 = &H1000
        VBAx64 = VBAx64Part1Andx86 Or VBAx64Part2
        AnyAddin = OfficeAddins Or Visio Or VB6 Or VBAx64
        VisualBasicCustomTool = &H2000
        CSharpCustomTool = &H4000
        CustomTools = VisualBasicCustomTool Or CSharpCustomTool
        VSAddin = &H8000
        ActiveXControl = &H10000
        DisabledItems = &H20000
    End Enum
End Namespace
