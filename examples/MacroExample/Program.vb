' Plays a VBA macro's part with 001's COM classes (made by CreateObject, called late-bound) and a
' container's part with its ActiveX controls.
'   MacroExample <text> <file> <folder> <database> <table or query> <field> <key> [<value>]
'   MacroExample form
Module Program
    ''' <summary>
    ''' COM objects, the clipboard and Windows Forms need a single-threaded apartment.
    ''' </summary>
    <STAThread>
    Sub Main(args As String())
        ' With "form" as the only argument, just the form is shown; otherwise args(0) to args(6)
        ' are read, so fewer than seven arguments throw.
        If args.Length = 1 AndAlso args(0) = "form" Then ShowForm() : Return
        Dim sText As String = args(0), sFile As String = args(1), sFolder As String = args(2)
        ' G is an Object, so every member call below is late-bound.
        Dim G As Object = CreateObject("OfficeProgrammingHelper.GARVEDOR")

        Console.WriteLine("Md5Hash: " & G.Text.Md5Hash(sText))
        Console.WriteLine("TrimAny(-): " & G.Text.TrimAny(sText, "-"))
        Console.WriteLine("GetTextHeight(100): " & G.Text.GetTextHeight(sText, New Drawing.Font("DejaVu Sans", 10), 100))
        Dim s1255 As String = G.Text.EncodingConvertByCodePage(sText, 65001, 1255)
        Dim sBack As String = G.Text.EncodingConvert(s1255, 1255, 65001)
        Console.WriteLine("UTF-8 -> 1255 -> UTF-8: " & sBack & " (unchanged: " & (sBack = sText) & ")")

        ' The 1 is VBATextDataFormat.UnicodeText; the later GetText calls pass no format.
        G.Clipboard.SetText(sText, 1)
        Console.WriteLine("Clipboard: " & G.Clipboard.GetText(1))
        G.Clipboard.Ascii2Unicode()
        Console.WriteLine("Ascii2Unicode: " & G.Clipboard.GetText(1))
        G.Clipboard.Unicode2Ascii()
        Console.WriteLine("Unicode2Ascii: " & G.Clipboard.GetText())
        G.Clipboard.Clear()
        Console.WriteLine("Clear: '" & G.Clipboard.GetText() & "'")

        Console.WriteLine("Screen: CM {0}, twips/pixel {1} x {2}, {3} x {4}", G.Screen.CM, G.Screen.TwipsPerPixelX, G.Screen.TwipsPerPixelY, G.Screen.Width, G.Screen.Height)

        Dim sNested As String = IO.Path.Combine(sFolder, "a", "b")
        G.Directory.CreateDirectory(sNested)
        Console.WriteLine("CreateDirectory " & sNested & ": " & G.Directory.Exists(sNested))
        Dim sCopy As String = IO.Path.Combine(sFolder, "new", IO.Path.GetFileName(sFile))
        G.File.Copy(sFile, sCopy)
        Console.WriteLine("Copy to " & sCopy & ": " & G.File.Exists(sCopy))
        Dim sOld As String = IO.Path.Combine(sNested, "old.txt")
        ' old.txt is created first, so the Move targets an existing file; the printed length and
        ' Exists show what was left.
        G.File.Create(sOld)
        G.File.Move(sCopy, sOld)
        Console.WriteLine("Move over " & sOld & ": " & FileLen(sOld) & " bytes, source left: " & G.File.Exists(sCopy))

        Dim V As Object = CreateObject("OfficeProgrammingHelper.VBADatabase")
        V.SetDB(CreateObject("DAO.DBEngine.120").OpenDatabase(args(3)))
        ' An eighth argument writes the setting first, so the read that follows shows it.
        If args.Length > 7 Then V.SettingSave(args(6), args(7))
        Console.WriteLine("Setting " & args(6) & ": " & V.SettingGet(args(6), "(default)"))
        ' ListFields separates names with vbNewLine; they are joined on one line here.
        Console.WriteLine("ListFields: " & Replace(V.ListFields(args(4)), vbNewLine, ", "))
        Console.WriteLine("NextValueOfFiendInTable: " & V.NextValueOfFiendInTable(args(4), args(5)))
        Console.WriteLine("IsTableOrQuery: '" & V.IsTableOrQuery(args(4)) & "', IsField: " & V.IsField(args(4), args(5)))
    End Sub

    Sub ShowForm()
        Dim f As New Form With {.Text = "MacroExample", .Width = 480, .Height = 360}
        CreateObject("OfficeProgrammingHelper.VBADatabase").SetDB(f) ' not a Database: shows its message
        Dim p As Control = CreateObject("OfficeProgrammingHelper.Panel")
        Dim d As OfficeProgrammingHelper.DateTimePicker = CreateObject("OfficeProgrammingHelper.DateTimePicker")
        Dim m As Control = CreateObject("OfficeProgrammingHelper.MonthCalendar")
        AddHandler d.Changed, Sub() Console.WriteLine("Changed: " & d.Value)
        ' d sits inside p, so its bounds are relative to the panel; m goes below the panel, which
        ' ends at y = 70.
        p.SetBounds(10, 10, 260, 60) : d.SetBounds(10, 15, 235, 25) : m.Location = New Drawing.Point(10, 90)
        p.Controls.Add(d) : f.Controls.Add(p) : f.Controls.Add(m)
        ' Blocks until the form is closed.
        Application.Run(f)
    End Sub
End Module
