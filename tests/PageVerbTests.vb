''' <summary>
''' The page verbs of DesktopModule.Main, run as a user runs them, on PDFs made here. No licence
''' helper is on this machine, so the verbs that check the licence first refuse; those are run
''' behind the check through the function the verb ends in.
''' </summary>
Public Class PageVerbTests
    Inherits ProgramTest

    ''' <summary>
    ''' Reads each page's /Rotate value in degrees, in page order, with PdfPig rather than the
    ''' library behind the verbs. The rotation tests below compare whole arrays of these values.
    ''' </summary>
    Private Shared Function Rotations(file As String) As Integer()
        Using doc = UglyToad.PdfPig.PdfDocument.Open(file)
            Return doc.GetPages().Select(Function(p) p.Rotation.Value).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub Version_PrintsTheFileVersion()
        Dim output As String = Nothing
        ' Only the start of the output is anchored, so a four-part dotted number may be followed
        ' by any other text.
        Assert.Equal(0, RunOutput(output, "VERSION"))
        Assert.Matches("^\d+\.\d+\.\d+\.\d+", output)
    End Sub

    <Fact>
    Public Sub PageCount_IsTheExitCode_AndZeroForAMissingFile()
        ' PAGECOUNT reports through the exit code: three pages give 3. A missing file also exits
        ' 0, so the message is what tells it apart from an empty result.
        Assert.Equal(3, Run("PAGECOUNT", MakePdf("a.pdf", "one", "two", "three")))
        Dim output As String = Nothing
        Assert.Equal(0, RunOutput(output, "PAGECOUNT", Out("missing.pdf")))
        Assert.Contains("File not found", output)
    End Sub

    <Fact>
    Public Sub SetLicense_WithAWrongKey_Refuses()
        ' VERSION alone exits 0 (see above). Put after a key that does not validate, the run exits
        ' 5.
        Assert.Equal(5, Run("SETLICENSE", "12345-12345-12345-12345", "VERSION"))
    End Sub

    <Fact>
    Public Sub BadCommandLine_Returns87AndShowsUsage()
        Dim output As String = Nothing
        ' APPEND takes two inputs and an output. With one argument it exits 87 and prints the
        ' usage text.
        Assert.Equal(87, RunOutput(output, "APPEND", "only-one.pdf"))
        Assert.Contains("Invalid command line.", output)
        Assert.Contains("Usage: win2pdfd.exe", output)
    End Sub

    <Fact>
    Public Sub Append_MergesBothFilesInOrder()
        Dim a = MakePdf("a.pdf", "first", "second")
        Dim b = MakePdf("b.pdf", "third")
        ' The verb is matched whatever its case. The pages of a come before those of b.
        Assert.Equal(0, Run("ApPeNd", a, b, Out("m.pdf")))
        Assert.Equal({"first", "second", "third"}, Pages(Out("m.pdf")))
    End Sub

    <Fact>
    Public Sub LicenceAfterVerbs_Unlicensed_AppendTheTrailerPage()
        ' These verbs still succeed unlicensed. They print a licence notice and add one page whose
        ' text contains "unlicensed" after the pages asked for: 4 + 1 merged pages give 6, with
        ' the extra page at index 5.
        Dim a = MakePdf("a.pdf", "first", "second", "third", "fourth")
        Dim output As String = Nothing
        Assert.Equal(0, RunOutput(output, "APPEND", a, MakePdf("b.pdf", "fifth"), Out("m.pdf")))
        Assert.Contains("activated license", output)
        Dim merged = Pages(Out("m.pdf"))
        Assert.Equal(6, merged.Length)
        Assert.Contains("unlicensed", merged(5))

        ' The range 2 to 3 is 1-based and inclusive, so "second" and "third" are followed by the
        ' extra page at index 2.
        Assert.Equal(0, Run("EXTRACTPAGES", a, "2", "3", Out("x.pdf")))
        Dim extracted = Pages(Out("x.pdf"))
        Assert.Equal({"second", "third"}, extracted.Take(2))
        Assert.Contains("unlicensed", extracted(2))

        ' DELETEPAGES removes the same inclusive range, leaving pages 1 and 4 and then the extra
        ' page.
        Assert.Equal(0, Run("DELETEPAGES", a, "2", "3", Out("d.pdf")))
        Dim kept = Pages(Out("d.pdf"))
        Assert.Equal({"first", "fourth"}, kept.Take(2))
        Assert.Contains("unlicensed", kept(2))
    End Sub

    <Fact>
    Public Sub LicenceFirstVerbs_Unlicensed_RefuseWithFiveAndWriteNothing()
        Dim a = MakePdf("a.pdf", "first", "second")
        ' These verbs check the licence before doing anything. Each exits 5, no output file
        ' appears, and the input is left in place.
        Assert.Equal(5, Run("ROTATEPAGES", a, "90", "1", Out("r.pdf")))
        Assert.Equal(5, Run("SPLITPAGESDELETE", a, Out("split"), "1"))
        Assert.Equal(5, Run("SETPDFVERSION", a, "1.6", Out("v.pdf")))
        Assert.False(File.Exists(Out("r.pdf")))
        Assert.False(File.Exists(Out("v.pdf")))
        Assert.True(File.Exists(a))
    End Sub

    <Fact>
    Public Sub RotatePage_OnePageOrAllPages()
        Dim a = MakePdf("a.pdf", "first", "second", "third")
        ' A page number of 2 rotates only that page. Page 0 rotates every page, and the output
        ' path may be the input itself, so a is overwritten.
        Assert.True(DesktopModule.DocoticRotatePage(a, 90, 2, Out("one.pdf")))
        Assert.Equal({0, 90, 0}, Rotations(Out("one.pdf")))
        Assert.True(DesktopModule.DocoticRotatePage(a, 270, 0, a))
        Assert.Equal({270, 270, 270}, Rotations(a))
        ' An angle of 45, or page 4 of a 3-page document, makes the function return False.
        Assert.False(DesktopModule.DocoticRotatePage(a, 45, 1, Out("bad.pdf")))
        Assert.False(DesktopModule.DocoticRotatePage(a, 90, 4, Out("bad.pdf")))
    End Sub

    <Fact>
    Public Sub SplitPDF_ByIncrement_AndWithOddPages()
        Dim a = MakePdf("doc.pdf", "p1", "p2", "p3", "p4", "p5")
        Dim folder = Out("split")
        ' Output files are named after the first page of each chunk. Five pages split by 2 give
        ' doc.1, doc.3 and doc.5, and the last holds the single remaining page.
        Assert.True(DesktopModule.DocoticSplitPDF(a, folder, "2"))
        Assert.Equal({"p1", "p2"}, Pages(Path.Combine(folder, "doc.1.pdf")))
        Assert.Equal({"p3", "p4"}, Pages(Path.Combine(folder, "doc.3.pdf")))
        Assert.Equal({"p5"}, Pages(Path.Combine(folder, "doc.5.pdf")))

        Dim odd = Out("odd")
        ' With the extra flag True, page 1 stands alone and the chunks of two start at page 2: 1 |
        ' 2-3 | 4-5.
        Assert.True(DesktopModule.DocoticSplitPDF(a, odd, "2", True))
        Assert.Equal({"p1"}, Pages(Path.Combine(odd, "doc.1.pdf")))
        Assert.Equal({"p2", "p3"}, Pages(Path.Combine(odd, "doc.2.pdf")))
        Assert.Equal({"p4", "p5"}, Pages(Path.Combine(odd, "doc.4.pdf")))
        Assert.False(DesktopModule.DocoticSplitPDF(a, Out("bad"), "3", True))
    End Sub

    <Fact>
    Public Sub SplitWithSearch_AfterOrBeforeTheFoundPage_AndNotFound()
        Dim a = MakePdf("doc.pdf", "p1", "p2 invoice", "p3", "p4 invoice", "p5")
        Dim after = Out("after")
        ' With True, each file ends on a page that contains the text. Pages 2 and 4 match, giving
        ' 1-2, 3-4 and then the rest, 5.
        Assert.True(DesktopModule.DocoticSplitWithSearch(a, after, "invoice", True))
        Assert.Equal({"p1", "p2 invoice"}, Pages(Path.Combine(after, "doc.1.pdf")))
        Assert.Equal({"p3", "p4 invoice"}, Pages(Path.Combine(after, "doc.3.pdf")))
        Assert.Equal({"p5"}, Pages(Path.Combine(after, "doc.5.pdf")))

        Dim before = Out("before")
        ' With False, each matching page starts a new file instead: 1 | 2-3 | 4-5.
        Assert.True(DesktopModule.DocoticSplitWithSearch(a, before, "invoice", False))
        Assert.Equal({"p1"}, Pages(Path.Combine(before, "doc.1.pdf")))
        Assert.Equal({"p2 invoice", "p3"}, Pages(Path.Combine(before, "doc.2.pdf")))
        Assert.Equal({"p4 invoice", "p5"}, Pages(Path.Combine(before, "doc.4.pdf")))

        ' No page contains "receipt", so the call returns False. Directory.EnumerateFiles throws
        ' on a missing folder, so the folder exists but holds no file.
        Assert.False(DesktopModule.DocoticSplitWithSearch(a, Out("none"), "receipt", True))
        Assert.False(Directory.EnumerateFiles(Out("none")).Any())
    End Sub

    <Fact>
    Public Sub DocInfo_SetsTheAuthor()
        Dim a = MakePdf("a.pdf", "first")
        ' The arguments are input, output and the author text. The verb name is again matched in
        ' mixed case.
        Assert.Equal(0, Run("DoCiNfO", a, Out("i.pdf"), "Jane Roe"))
        Using doc = UglyToad.PdfPig.PdfDocument.Open(Out("i.pdf"))
            Assert.Equal("Jane Roe", doc.Information.Author)
            ' Saved with UpdateCreator False: the Creator is the document's (none here).
            Assert.Equal("", If(doc.Information.Creator, ""))
        End Using
    End Sub

    <Fact>
    Public Sub SetPDFVersion_RaisesButNeverLowers()
        Dim a = MakePdf("a.pdf", "first")
        ' The call goes through reflection, past the licence check, and its Boolean comes back
        ' boxed. MakePdf writes a %PDF-1.4 header, so the new header shows the version was raised.
        Assert.True(CallPrivate("SetPDFVersion", a, "1.6", Out("v.pdf")))
        Assert.StartsWith("%PDF-1.6", File.ReadAllText(Out("v.pdf")))
        ' Going from 1.6 down to 1.3 returns False and writes no file. A number such as 2.5 also
        ' returns False.
        Assert.False(CallPrivate("SetPDFVersion", Out("v.pdf"), "1.3", Out("low.pdf")))
        Assert.False(File.Exists(Out("low.pdf")))
        Assert.False(CallPrivate("SetPDFVersion", a, "2.5", Out("bad.pdf")))
        ' A file that opens only with the password the program was given.
        Assert.Equal(0, Run("EnCrYpT", a, Out("e.pdf"), "fffffffc", "128", "owner", "user"))
        ' The encrypted file was made in a separate process, but this call runs in-process. So the
        ' shared password field is set here directly; the ProgramTest constructor clears it before
        ' each test.
        DesktopModule._password = "user"
        Assert.True(CallPrivate("SetPDFVersion", Out("e.pdf"), "1.7", Out("e17.pdf")))
        Assert.True(DesktopModule.CheckPDFVersion(Out("e17.pdf"), "1.7"))
    End Sub

    <Fact>
    Public Sub ExtractText_AllPagesOrOnePage()
        Dim a = MakePdf("a.pdf", "alpha words", "beta words")
        ' "0" writes every page's text. Each page here holds one line, so the file has one line
        ' per page.
        Assert.Equal(0, Run("ExTrAcTtExT", a, Out("all.txt"), "0"))
        Assert.Equal({"alpha words", "beta words"}, File.ReadAllLines(Out("all.txt")))
        ' With "1" then page 2, only that page's text is written. Page 3 of a 2-page document
        ' exits 5 and creates no file.
        Assert.Equal(0, Run("ExTrAcTtExT", a, Out("two.txt"), "1", "2"))
        Assert.Equal({"beta words"}, File.ReadAllLines(Out("two.txt")))
        Assert.Equal(5, Run("ExTrAcTtExT", a, Out("none.txt"), "1", "3"))
        Assert.False(File.Exists(Out("none.txt")))
    End Sub

    <Fact>
    Public Sub PasswordProtectedInput_OpensOnlyWithTheRightPassword()
        Dim plain = MakePdf("a.pdf", "first", "second")
        ' PdfSharp writes an encrypted copy with separate user and owner passwords.
        Using doc = PdfSharp.Pdf.IO.PdfReader.Open(plain, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify)
            doc.SecuritySettings.UserPassword = "user"
            doc.SecuritySettings.OwnerPassword = "owner"
            doc.Save(Out("locked.pdf"))
        End Using
        ' The separate process has no password, so PAGECOUNT exits 0, the same code as for a
        ' missing file.
        Assert.Equal(0, Run("PAGECOUNT", Out("locked.pdf")))
        DesktopModule._password = "user"
        ' In-process, GetNumPages opens the file with the shared password. A wrong one surfaces as
        ' Docotic's IncorrectPasswordException rather than a count.
        Assert.Equal(2, DesktopModule.GetNumPages(Out("locked.pdf")))
        DesktopModule._password = "wrong"
        Assert.Throws(Of BitMiracle.Docotic.Pdf.IncorrectPasswordException)(Function() DesktopModule.GetNumPages(Out("locked.pdf")))
    End Sub

    <Fact>
    Public Sub NotAPdf_IsReportedAsInvalid()
        Dim txt = Out("a.pdf")
        File.WriteAllText(txt, "plain text, not a PDF")
        Dim output As String = Nothing
        ' A text file named .pdf makes APPEND exit 5 and report an invalid PDF.
        Assert.Equal(5, RunOutput(output, "ApPeNd", txt, txt, Out("m.pdf")))
        Assert.Contains("invalid PDF", output)
    End Sub

    <Fact>
    Public Sub DeleteWebTemp_RemovesOnlyTemporaryCopies()
        ' The same extension gives different results by location: a copy in the system temp folder
        ' is deleted, while one in the test folder is kept.
        Dim temp = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".win2pdftemp")
        File.WriteAllText(temp, "x")
        Dim kept = Path.Combine(dir, "input.win2pdftemp")
        File.WriteAllText(kept, "x")
        DesktopModule.DeleteWebTemp(temp)
        DesktopModule.DeleteWebTemp(kept)
        Assert.False(File.Exists(temp))
        Assert.True(File.Exists(kept))
    End Sub
End Class
