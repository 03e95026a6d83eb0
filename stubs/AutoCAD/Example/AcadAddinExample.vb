''' <summary>
''' Example of the host's part, standing in for the AutoCAD add-in that drives the programs: it
''' reads an outline (001) or texts (002) from a small file, hands them in through the programs'
''' public members as the add-in does with what it picks in AutoCAD, and shows Form1. What is
''' drawn goes to the AutoCAD stand-in, which prints it.
''' Usage: AcadAddinExample 001 outline.txt (one side a line: X1 Y1 X2 Y2)
'''        AcadAddinExample 002 texts.txt (the text height, then one text a line: ch X Y 1 0 "text)
''' </summary>
Module AcadAddinExample

    Sub Main(args As String())
        Dim lines As String() = File.ReadAllLines(args(1)).Where(Function(l) l.Trim() <> "").ToArray()
        If args(0) = "001" Then
            Dim form As New WindowsAppJwwJibanmen.Form1
            form.ACADflg = True
            ' The add-in's own data folder, with the files that 001 keeps there.
            form.ACAD_DataPath = Path.Combine(Path.GetTempPath(), "AcadAddinExample")
            Dim keisoku As String = Path.Combine(form.ACAD_DataPath, "Things", "Keisoku")
            Directory.CreateDirectory(keisoku)
            If Not File.Exists(Path.Combine(keisoku, "DATA8.ini")) Then File.WriteAllText(Path.Combine(keisoku, "DATA8.ini"), "")
            form.DnACADPath()
            form.LineNum = lines.Length - 1
            form.LineBoundary()
            For i = 0 To form.LineNum
                Dim v As Double() = lines(i).Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(AddressOf Double.Parse).ToArray()
                form.DnLine(v(0), v(1), v(2), v(3), i)
            Next
            form.ShowDialog()
        Else
            Dim form As New WindowsAppJwwJibanmenSum.Form1
            form.ACADflg = True
            form.DnTxtH(Double.Parse(lines(0)))
            form.TextNum = lines.Length - 2
            form.TextBoundary()
            For i = 0 To form.TextNum
                form.DnText(lines(i + 1), i)
            Next
            form.ShowDialog()
        End If
    End Sub

End Module
