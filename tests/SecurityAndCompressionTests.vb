Imports BitMiracle.Docotic.Pdf

''' <summary>
''' Encryption, watermarks, signatures and compression. ENCRYPT, WATERMARK and COMPRESS are run
''' through the code's own spellings that skip the licence check; SIGN checks the licence first,
''' so it is run behind the check through DocoticSignPDF.
''' </summary>
Public Class SecurityAndCompressionTests
    Inherits ProgramTest

    ''' <summary>
    ''' Tests for the encrypt, watermark, sign and compress commands. Each test runs a command,
    ''' checks its exit code, and then checks the PDF it wrote with Docotic, with PdfPig, or, for
    ''' signatures, with the pdfsig tool. Most calls go through Run or RunOutput with a verb and its
    ''' arguments. Sign instead pads its arguments to twelve and passes them, together with the
    ''' certificate at Signer, to DocoticSignPDF through CallPrivate. MakeImagePdf writes a PDF by
    ''' hand whose image is large and noisy enough that recompressing it has to shrink the file.
    ''' </summary>
    Private Shared ReadOnly Signer As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "signer.pfx")

    Private Shared Function Sign(ParamArray args As String()) As Integer
        ' Pads the arguments with empty strings up to twelve, so callers give only the leading
        ' ones: four arguments get eight empty strings. More than twelve makes the Repeat count
        ' negative, and Repeat then throws.
        Dim all = args.Concat(Enumerable.Repeat("", 12 - args.Length)).ToArray()
        Return CallPrivate("DocoticSignPDF", all)
    End Function

    ''' <summary>The lines pdfsig (poppler-utils) prints for file.</summary>
    Private Shared Function PdfSig(file As String) As String
        ' The path is quoted so that a name with spaces reaches pdfsig as one argument; only
        ' standard output is captured.
        Using p = Process.Start(New ProcessStartInfo("pdfsig", """" & file & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' Standard output is read to the end before WaitForExit, so a full pipe cannot block
            ' the child while the test waits for it to exit.
            Dim text = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text
        End Using
    End Function

    ''' <summary>A one-page PDF with a line of text and a 600 x 600 noisy RGB image stored without loss.</summary>
    Private Function MakeImagePdf(name As String) As String
        ' The fixed seed makes the noise the same on every run, and with it the file size and the
        ' compression ratio checked later.
        Dim random As New Random(7)
        ' 600 x 600 pixels of three bytes each is 1,080,000 bytes; the upper bound is one less
        ' because VB array bounds are inclusive.
        Dim pixels(600 * 600 * 3 - 1) As Byte
        For i = 0 To pixels.Length - 1
            ' i \ 3 is the pixel index and Mod 600 is its column, so each byte is column \ 3 plus
            ' noise below 40. Column 599 gives 199 + 39, at most 238, which fits in a byte.
            pixels(i) = CByte((i \ 3 Mod 600) \ 3 + random.Next(40))
        Next
        Dim packed As New MemoryStream
        ' FlateDecode expects a zlib stream, but DeflateStream writes raw deflate, so the two zlib
        ' header bytes are written first.
        packed.Write({&H78, &H9C}, 0, 2)
        ' leaveOpen keeps packed usable after this stream is disposed, and disposing is what
        ' writes the final deflate block.
        Using deflate As New IO.Compression.DeflateStream(packed, IO.Compression.CompressionLevel.Optimal, True)
            deflate.Write(pixels, 0, pixels.Length)
        End Using
        Dim data = packed.ToArray()
        Dim content = "q 400 0 0 400 100 200 cm /Im1 Do Q BT /F1 14 Tf 72 700 Td (Quarterly report) Tj ET"
        ' Objects are numbered by position from 1, so the references 2 0 R to 6 0 R depend on this
        ' order. The @ marks where the binary image data goes.
        Dim objs = {"<< /Type /Catalog /Pages 2 0 R >>", "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
            "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Resources << /Font << /F1 4 0 R >> /XObject << /Im1 5 0 R >> >> /Contents 6 0 R >>",
            "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>",
            "<< /Type /XObject /Subtype /Image /Width 600 /Height 600 /ColorSpace /DeviceRGB /BitsPerComponent 8 /Filter /FlateDecode /Length " & data.Length & " >>" & vbLf & "stream" & vbLf & "@" & vbLf & "endstream",
            "<< /Length " & content.Length & " >>" & vbLf & "stream" & vbLf & content & vbLf & "endstream"}
        ' Code page 28591 is Latin-1, one byte per character, so the content's /Length and the
        ' xref offsets are exact.
        Dim latin1 = Text.Encoding.GetEncoding(28591)
        Dim pdf As New MemoryStream
        Dim offsets As New List(Of Long)
        Dim write = Sub(s As String) pdf.Write(latin1.GetBytes(s), 0, latin1.GetByteCount(s))
        write("%PDF-1.4" & vbLf)
        For i = 0 To objs.Length - 1
            offsets.Add(pdf.Length)
            Dim parts = objs(i).Split("@"c)
            write(i + 1 & " 0 obj" & vbLf & parts(0))
            ' Only the image object contains @, so only that object gets the raw compressed bytes
            ' between its dictionary and endstream.
            If parts.Length > 1 Then pdf.Write(data, 0, data.Length) : write(parts(1))
            write(vbLf & "endobj" & vbLf)
        Next
        Dim xref = pdf.Length
        ' Entry 0 is the free list head with generation 65535. Every other entry is a ten-digit
        ' offset, and each entry line is 20 bytes with its trailing space and LF.
        write("xref" & vbLf & "0 " & objs.Length + 1 & vbLf & "0000000000 65535 f " & vbLf & String.Concat(offsets.Select(Function(o) o.ToString("D10") & " 00000 n " & vbLf)))
        write("trailer" & vbLf & "<< /Size " & objs.Length + 1 & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
        File.WriteAllBytes(Out(name), pdf.ToArray())
        Return Out(name)
    End Function

    <Fact>
    Public Sub Encrypt_EachAlgorithm_OpensOnlyWithTheUserPassword()
        Dim a = MakePdf("a.pdf", "secret text")
        For Each algorithm In {"40", "128", "128aes", "256aes"}
            Dim locked = Out(algorithm & ".pdf")
            Assert.Equal(0, Run("EnCrYpT", a, locked, "fffffffc", algorithm, "owner", "user"))
            ' Without a password, PdfPig refuses to open the file.
            Assert.Throws(Of UglyToad.PdfPig.Exceptions.PdfDocumentEncryptedException)(Sub() UglyToad.PdfPig.PdfDocument.Open(locked).Dispose())
            Using doc = UglyToad.PdfPig.PdfDocument.Open(locked, New UglyToad.PdfPig.ParsingOptions With {.Password = "user"})
                Assert.Equal("secret text", doc.GetPage(1).Text)
            End Using
            ' Docotic rejects a wrong password too, which shows that a password is really
            ' required.
            Assert.Throws(Of IncorrectPasswordException)(Sub() Call New PdfDocument(locked, New PdfStandardDecryptionHandler("wrong")).Dispose())
        Next
        ' Reads the algorithm back from each of the four files written in the loop, in the loop's
        ' order.
        Assert.Equal({PdfEncryptionAlgorithm.Standard40Bit, PdfEncryptionAlgorithm.Standard128Bit, PdfEncryptionAlgorithm.Aes128Bit, PdfEncryptionAlgorithm.Aes256Bit},
                     {"40", "128", "128aes", "256aes"}.Select(Function(x) PdfDocument.GetEncryptionInfo(Out(x & ".pdf")).Algorithm).ToArray())
    End Sub

    <Fact>
    Public Sub Encrypt_PermissionsWithoutPrinting_ReadBackAsSuch_AndAnOwnerPasswordIsRequired()
        Dim a = MakePdf("a.pdf", "secret text")
        ' fffff8 differs from fffffffc only in the value 4, the print bit of the standard
        ' permission flags, so this file denies printing. The empty user password lets it open
        ' without a password.
        Assert.Equal(0, Run("EnCrYpT", a, Out("noprint.pdf"), "fffffff8", "128aes", "owner", ""))
        Using doc As New PdfDocument(Out("noprint.pdf"))
            Assert.False(doc.GrantedPermissions.PrintDocument)
            Assert.True(doc.GrantedPermissions.ModifyContents)
            Assert.False(doc.GrantedPermissions.IsOwner)
        End Using
        Using doc As New PdfDocument(Out("noprint.pdf"), New PdfStandardDecryptionHandler("owner"))
            Assert.True(doc.GrantedPermissions.IsOwner)
        End Using

        Dim output As String = Nothing
        ' An empty owner password is refused with exit code 5, before any output is written.
        Assert.Equal(5, RunOutput(output, "EnCrYpT", a, Out("none.pdf"), "fffffffc", "128aes", "", "user"))
        Assert.Contains("owner password is required", output)
        Assert.False(File.Exists(Out("none.pdf")))
    End Sub

    <Fact>
    Public Sub Watermark_OverOrUnderThePages_SkippingThoseBeforeAndAfter()
        Dim a = MakePdf("a.pdf", "page one", "page two", "page three", "page four")
        Dim mark = MakePdf("mark.pdf", "DRAFT")
        ' With 1 and 1 the first and last pages are skipped. The mark is drawn over the page, so
        ' its text reads after the page's own text.
        Assert.Equal(0, Run("WaTeRmArK", a, mark, Out("w.pdf"), "watermark", "1", "1"))
        Assert.Equal({"page one", "page twoDRAFT", "page threeDRAFT", "page four"}, Pages(Out("w.pdf")))
        ' As a background with 0 and 0, every page gets the mark, and its text comes before the
        ' page's text.
        Assert.Equal(0, Run("WaTeRmArK", a, mark, Out("b.pdf"), "background", "0", "0"))
        Assert.Equal({"DRAFTpage one", "DRAFTpage two", "DRAFTpage three", "DRAFTpage four"}, Pages(Out("b.pdf")))
    End Sub

    <Fact>
    Public Sub Watermark_NineArguments_EncryptsWithTheOwnerPassword_ALinkModeInPlaceKeepsTheCallersFileAndInfo()
        Dim a = MakePdf("a.pdf", "page one")
        ' The ninth argument is an owner password, and the output is encrypted with it.
        Assert.Equal(0, Run("WaTeRmArK", a, MakePdf("mark.pdf", "DRAFT"), Out("w.pdf"), "watermark", "0", "0", "", "owner"))
        Assert.NotNull(PdfDocument.GetEncryptionInfo(Out("w.pdf")))
        Using doc As New PdfDocument(Out("w.pdf"), New PdfStandardDecryptionHandler("owner"))
            Assert.True(doc.GrantedPermissions.IsOwner)
        End Using

        Dim letter = MakePdf("letter.pdf", "letter text")
        Assert.Equal(0, Run("DoCiNfO", letter, letter, "Jane Author"))
        ' Input and output are the same file, and the author set just before must survive the
        ' rewrite.
        Assert.Equal(0, Run("WaTeRmArK", letter, MakePdf("head.pdf", "LETTERHEAD"), letter, "backgroundlink", "0", "0", "", "owner"))
        Assert.Equal({"LETTERHEADletter text"}, Pages(letter))
        Using doc As New PdfDocument(letter, New PdfStandardDecryptionHandler("owner"))
            Assert.Equal("Jane Author", doc.Info.Author)
        End Using
    End Sub

    <Fact>
    Public Sub Sign_WritesAValidDetachedSignature_WithAStampWhenPlaced_KeepingAnEncryptedFilesRestrictions()
        Dim a = MakePdf("a.pdf", "contract")
        ' The plain SIGN verb goes through the licence check, which refuses with exit code 5.
        Assert.Equal(5, Run("SIGN", a, Out("s.pdf"), Signer, "secret"))
        Assert.Equal(0, Sign(a, Out("s.pdf"), Signer, "secret", "", "Approval", "Office", "jane@example.org"))
        Dim report = PdfSig(Out("s.pdf"))
        Assert.Contains("Signature is Valid.", report)
        Assert.Contains("Win2PDF Test Signer", report)
        Assert.Contains("SHA-256", report)

        ' The last four arguments place a visible stamp; the widget checked below matches the last
        ' two, 200 by 50.
        Assert.Equal(0, Sign(a, Out("stamp.pdf"), Signer, "secret", "", "", "", "", "72", "72", "200", "50"))
        Assert.Contains("Signature is Valid.", PdfSig(Out("stamp.pdf")))
        Using doc = UglyToad.PdfPig.PdfDocument.Open(Out("stamp.pdf"))
            ' Single also asserts that the page has exactly one annotation.
            Dim widget = doc.GetPage(1).GetAnnotations().Single()
            Assert.Equal(200, widget.Rectangle.Width, 1)
            Assert.Equal(50, widget.Rectangle.Height, 1)
        End Using

        Assert.Equal(0, Run("EnCrYpT", a, Out("noprint.pdf"), "fffffff8", "128aes", "owner", ""))
        ' The encrypted input is opened with its owner password, given as the fifth argument.
        Assert.Equal(0, Sign(Out("noprint.pdf"), Out("locked.pdf"), Signer, "secret", "owner"))
        Using doc As New PdfDocument(Out("locked.pdf"))
            ' The signed copy keeps the input's restrictions: printing is still denied and copying
            ' still allowed.
            Assert.False(doc.GrantedPermissions.PrintDocument)
            Assert.True(doc.GrantedPermissions.CopyContents)
        End Using
    End Sub

    <Fact>
    Public Sub Sign_WrongCertificatePassword_OrMissingFile()
        Dim a = MakePdf("a.pdf", "contract")
        ' A wrong certificate password gives ERROR_BAD_FORMAT and leaves no output behind.
        Assert.Equal(DesktopModule.ERROR_BAD_FORMAT, Sign(a, Out("s.pdf"), Signer, "wrong"))
        Assert.False(File.Exists(Out("s.pdf")))
        Assert.Equal(DesktopModule.ERROR_FILE_NOT_FOUND, Sign(Out("missing.pdf"), Out("s.pdf"), Signer, "secret"))
    End Sub

    <Fact>
    Public Sub Compress_RecompressesImages_KeepsText_EvenInPlace()
        Dim big = MakeImagePdf("big.pdf")
        Assert.Equal(0, Run("CoMpReSs", big, "30", Out("small.pdf")))
        ' With the setting 30, the output must be under half the input's size, and the text line
        ' must still read back.
        Assert.True(New FileInfo(Out("small.pdf")).Length < New FileInfo(big).Length \ 2)
        Assert.Equal({"Quarterly report"}, Pages(Out("small.pdf")))

        Dim size = New FileInfo(big).Length
        ' Compressing onto the input file itself must also work; the old size is taken first so
        ' the result can be compared with it.
        Assert.Equal(0, Run("CoMpReSs", big, "30", big))
        Assert.True(New FileInfo(big).Length < size \ 2)

        Dim output As String = Nothing
        ' A setting that is not a number gives exit code 87 and no output file.
        Assert.Equal(87, RunOutput(output, "CoMpReSs", big, "high", Out("bad.pdf")))
        Assert.False(File.Exists(Out("bad.pdf")))
    End Sub
End Class
