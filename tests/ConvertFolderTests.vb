Imports System.Drawing

''' <summary>
''' The convert verbs and the batch and watch folders. Those verbs check the licence first and have
''' no spelling that skips it, so the tests call what each verb ends in, behind the check:
''' PrintFileNameToWin2PDF and frmConvertFolder's members.
''' </summary>
Public Class ConvertFolderTests
    Inherits ProgramTest

    ''' <summary>
    ''' Draws the text in black on a white 400 by 100 bitmap, saves it as PNG in the test folder and
    ''' returns the full path. A name with a subfolder needs that folder to exist already.
    ''' </summary>
    Private Function MakePng(name As String, text As String) As String
        Using bmp As New Bitmap(400, 100)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                g.DrawString(text, New Font("DejaVu Sans", 20), Brushes.Black, 10, 30)
            End Using
            bmp.Save(Out(name), Imaging.ImageFormat.Png)
        End Using
        Return Out(name)
    End Function

    <Fact>
    Public Sub Convert_APngAndAText_BecomePdfs()
        ' CallPrivate reaches the non-public conversion. A PNG becomes a PDF with exactly one
        ' page.
        Assert.True(CallPrivate("PrintFileNameToWin2PDF", MakePng("p.png", "png"), Out("p.pdf"), False))
        Assert.Single(Pages(Out("p.pdf")))
        File.WriteAllText(Out("t.txt"), "plain text words")
        Assert.True(CallPrivate("PrintFileNameToWin2PDF", Out("t.txt"), Out("t.pdf"), True))
        Assert.Contains("plain text words", Pages(Out("t.pdf"))(0))

        ' A kind with no direct conversion goes to the printer through its application's printto
        ' command (here one that hands the file to lp); waiting returns once the printer has
        ' taken PDFPostFileName.
        File.WriteAllText(Out("print.exe"), "#!/bin/sh" & vbLf & "exec lp -d ""$2"" ""$1""" & vbLf)
        ' The script must be executable before the printto command can start it, and WaitForExit
        ' makes sure chmod has finished first.
        Process.Start("chmod", "+x " & Out("print.exe")).WaitForExit()
        File.WriteAllText(Out("note.w2p"), "printed note")
        ' The extension maps to the ProgID W2PTest. Its Printto command passes the file as %1 and
        ' the printer as %2, which match the script's "$1" and "$2".
        Using ext = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(".w2p"), cmd = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("W2PTest\shell\Printto\command")
            ext.SetValue("", "W2PTest")
            cmd.SetValue("", Out("print.exe") & " ""%1"" ""%2""")
        End Using
        Try
            ' The call runs on a task so that the wait can be bounded. If it has not returned
            ' within 60 seconds, the PDFPostFileName setting is deleted so that the pending call
            ' is not left waiting on it and Result below can finish.
            Dim printing = Task.Run(Function() CallPrivate("PrintFileNameToWin2PDF", Out("note.w2p"), Out("note.pdf"), True))
            If Not printing.Wait(60000) Then Interaction.DeleteSetting("BriviRex", "Win2PDF", "PDFPostFileName")
            Assert.True(printing.Result)
            Assert.Single(Pages(Out("note.pdf")))

            ' A default kind whose printto command has no value passes on to the other kinds.
            Using ext = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(".w2p"), others = ext.CreateSubKey("OpenWithProgids")
                ' The default ProgID now names W2PEmpty, whose command key is created empty below.
                ' OpenWithProgids still lists W2PTest, so the print has to come from that entry.
                ext.SetValue("", "W2PEmpty")
                others.SetValue("W2PTest", "")
            End Using
            ' The key is created and closed at once, so it exists but holds no default value.
            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("W2PEmpty\shell\Printto\command").Close()
            printing = Task.Run(Function() CallPrivate("PrintFileNameToWin2PDF", Out("note.w2p"), Out("again.pdf"), True))
            If Not printing.Wait(60000) Then Interaction.DeleteSetting("BriviRex", "Win2PDF", "PDFPostFileName")
            Assert.True(printing.Result)
            Assert.Single(Pages(Out("again.pdf")))
        Finally
            ' Every key added is removed so that the associations do not reach other tests.
            ' W2PEmpty is deleted with False because it is absent if the test stopped before
            ' creating it.
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree(".w2p")
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree("W2PTest")
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree("W2PEmpty", False)
        End Try
    End Sub

    <Fact>
    Public Sub ConvertTo_TextAndWordProcessingFormats()
        Dim a = MakePdf("a.pdf", "first words", "second words")
        ' "textunformatted" writes plain text. The second page's words are checked, so the output
        ' must go past the first page.
        Assert.True(frmConvertFolder.ConvertFile(a, Out("a.txt"), "textunformatted", False))
        Assert.Contains("second words", File.ReadAllText(Out("a.txt")))
        Assert.True(frmConvertFolder.ConvertFile(a, Out("a.rtf"), "rtf", False))
        Assert.Contains("first words", File.ReadAllText(Out("a.rtf")))
    End Sub

    <Fact>
    Public Sub BatchConvert_AFolderOfThreeKinds_GivesOnePdfEach()
        Directory.CreateDirectory(Out("in"))
        MakePdf("in/a.pdf", "alpha page")
        MakePng("in/b.png", "bravo")
        File.WriteAllText(Out("in/c.txt"), "charlie text")
        ' ConvertFolder returns the number of files converted: one each for the PDF, the PNG and
        ' the text. Each output is named after its input with .pdf, and the PDF input gets its own
        ' copy too.
        Assert.Equal(3, frmConvertFolder.ConvertFolder(Nothing, Out("in"), Out("out"), "pdf", "individual", Out("out")))
        Assert.Contains("alpha page", Pages(Out("out/a.pdf"))(0))
        Assert.Single(Pages(Out("out/b.pdf")))
        Assert.Contains("charlie text", Pages(Out("out/c.pdf"))(0))
    End Sub

    <Fact>
    Public Sub BatchConvert_WithSubfolders_MirrorsTheTree()
        Directory.CreateDirectory(Out("in/sub"))
        MakePdf("in/a.pdf", "top page")
        MakePdf("in/sub/b.pdf", "sub page")
        ' The recursive form recreates in/sub as out/sub, so b.pdf lands at out/sub/b.pdf, and the
        ' count covers both levels.
        Assert.Equal(2, frmConvertFolder.ConvertFolderRecursive(Nothing, Out("in"), Out("out"), "pdf", "individual", Out("out")))
        Assert.Contains("top page", Pages(Out("out/a.pdf"))(0))
        Assert.Contains("sub page", Pages(Out("out/sub/b.pdf"))(0))
    End Sub

    <Fact>
    Public Sub BatchConvert_AnEmptyFolder_OrAnUnknownFormat_ConvertsNothing()
        Directory.CreateDirectory(Out("in"))
        ' An empty source folder converts nothing and returns 0.
        Assert.Equal(0, frmConvertFolder.ConvertFolder(Nothing, Out("in"), Out("out"), "pdf", "individual", Out("out")))
        MakePdf("in/a.pdf", "page")
        Assert.False(frmConvertFolder.ValidConvertFormat("jpg"))
        ' "jpg" fails ValidConvertFormat, so nothing is converted even with a PDF present, and the
        ' output folder is either absent or empty.
        Assert.Equal(0, frmConvertFolder.ConvertFolder(Nothing, Out("in"), Out("out"), "jpg", "individual", Out("out")))
        Assert.False(Directory.Exists(Out("out")) AndAlso Directory.GetFiles(Out("out")).Any())
    End Sub

    <Fact>
    Public Sub TheFolderWindow_Unlicensed_RefusesAsTheVerbsDo_AndConvertsNothing()
        Directory.CreateDirectory(Out("in"))
        MakePdf("in/a.pdf", "page")
        ' The window is checked once with watch False and once with watch True.
        For Each watch In {False, True}
            Using form As New frmConvertFolder(Nothing, watch)
                ' Drive shows the dialog and runs the steps in turn: fill in the three folders and
                ' press Start, answer the program's message box, then press Close.
                Drive(Sub() form.ShowDialog(),
                      Function()
                          Find(Of Windows.Forms.TextBox)(form, "txtSource").Text = Out("in")
                          Find(Of Windows.Forms.TextBox)(form, "txtDone").Text = Out("done")
                          Find(Of Windows.Forms.TextBox)(form, "txtOutput").Text = Out("out")
                          Return Click(Find(Of Windows.Forms.Button)(form, "btnStart"))
                      End Function,
                      Function() Answer("Win2PDF Desktop", "OK"),
                      Function() Click(Find(Of Windows.Forms.Button)(form, "btnClose")))
            End Using
        Next
        ' Neither the output folder nor the done folder may appear, and the source file must stay
        ' in place, so the refusal came before any file work.
        Assert.False(Directory.Exists(Out("out")) OrElse Directory.Exists(Out("done")))
        Assert.True(File.Exists(Out("in/a.pdf")))
    End Sub

    <Fact>
    Public Sub WatchConvert_ConvertsADroppedFile_AndMovesIt_UntilStopped()
        Directory.CreateDirectory(Out("watch"))
        Dim fc As New frmConvertFolder(Nothing, False)
        ' WatchFolder keeps running while it watches, so it runs on a task and the test checks
        ' afterwards that it ends.
        Dim watching = Task.Run(Function() fc.WatchFolder(Out("watch"), Out("done"), Out("out"), "pdf", True, 0))
        Try
            ' The file is made elsewhere and moved in, so it appears in the watched folder in one
            ' step and not while it is still being written.
            File.Move(MakePng("drop.png", "dropped"), Out("watch/drop.png"))
            ' Arrived waits for the file to reach the done folder, which happens after conversion,
            ' so the PDF can be checked next.
            Arrived(Out("done/drop.png"))
            Assert.Single(Pages(Out("out/drop.pdf")))
            Assert.False(File.Exists(Out("watch/drop.png")))
        Finally
            ' Disposing the form ends the watch. The task must then finish within ten seconds and
            ' report True.
            fc.Dispose()
        End Try
        Assert.True(watching.Wait(10000), "the watch did not stop")
        Assert.True(watching.Result)
    End Sub
End Class
