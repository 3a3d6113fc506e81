Imports System.Drawing
Imports System.Drawing.Imaging

''' <summary>
''' Pages to images (run through each verb's own spelling that skips the licence check) and images
''' to PDF (those verbs check the licence first, so TiffToPdf.convert is called behind it).
''' </summary>
Public Class ImageTests
    Inherits ProgramTest

    ''' <summary>
    ''' two.tif holds two frames and is used to check that each frame becomes a page.
    ''' </summary>
    Private Shared ReadOnly TwoFrames As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "two.tif")

    ''' <summary>
    ''' Each call writes a new three-page PDF under the same name, replacing the last one.
    ''' </summary>
    Private Function ThreePages() As String
        Return MakePdf("a.pdf", "page one", "page two", "page three")
    End Function

    ''' <summary>The colour type byte of a PNG file's header: 0 grey, 2 RGB, 4 grey and alpha, 6 RGB and alpha.</summary>
    Private Shared Function PngColorType(file As String) As Integer
        ' A PNG starts with an 8-byte signature, then the IHDR length and type (4 bytes each),
        ' width and height (4 bytes each) and the bit depth at byte 24, so byte 25 is the colour
        ' type.
        Return IO.File.ReadAllBytes(file)(25)
    End Function

    ''' <summary>
    ''' Gives one "widthxheight" string per page, in points rounded by CInt.
    ''' </summary>
    Private Shared Function PageSizes(file As String) As String()
        Using doc = UglyToad.PdfPig.PdfDocument.Open(file)
            Return doc.GetPages().Select(Function(p) CInt(p.Width) & "x" & CInt(p.Height)).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub PdfToJpeg_OnePage_AtTheResolutionAsked()
        ' This asks for page 2 at 36 dpi across and 18 down. The 612 by 792 point page is 8.5 by
        ' 11 inches, so 8.5 × 36 = 306 and 11 × 18 = 198.
        Assert.Equal(0, Run("PdF2JpG", ThreePages(), Out("p2.jpg"), "2", "36", "18"))
        Using img = Image.FromFile(Out("p2.jpg"))
            Assert.Equal(ImageFormat.Jpeg.Guid, img.RawFormat.Guid)
            Assert.Equal(New Size(306, 198), img.Size)
        End Using
        Dim output As String = Nothing
        ' Page 9 of a three-page file is out of range: the verb exits with 5 and prints a message.
        Assert.Equal(5, RunOutput(output, "PdF2JpG", ThreePages(), Out("p9.jpg"), "9"))
        Assert.Contains("invalid page number", output)
        ' The all-capitals spelling exits with 5 even for a valid page, unlike the mixed-case
        ' spelling above.
        Assert.Equal(5, Run("PDF2JPG", ThreePages(), Out("p1.jpg"), "1"))
    End Sub

    <Fact>
    Public Sub PdfToPng_GreyOrTransparent_AndAPageRangeWithoutAFolder()
        Dim a = ThreePages()
        Assert.Equal(0, Run("PdF2PnGgRaY", a, Out("grey.png"), "1", "36", "36"))
        ' The grey output may be stored with or without alpha, as colour type 0 or 4.
        Assert.Contains(PngColorType(Out("grey.png")), {0, 4})
        Assert.Equal(0, Run("PdF2PnGtRaNsPaReNt", a, Out("clear.png"), "1", "36", "36"))
        Assert.Equal(6, PngColorType(Out("clear.png")))
        Using img As New Bitmap(Out("clear.png"))
            ' The transparent output leaves the top-left corner, which has no text, fully
            ' transparent.
            Assert.Equal(0, img.GetPixel(0, 0).A)
        End Using

        ' Pages 2 to 3 become range.1.png and range.2.png. The files are numbered within the range
        ' and not by page number, so no third file appears.
        Assert.Equal(0, Run("PdF2PnG", a, "range.png", "2", "3", "36", "36"))
        Assert.True(File.Exists(Out("range.1.png")))
        Assert.True(File.Exists(Out("range.2.png")))
        Assert.False(File.Exists(Out("range.3.png")))
    End Sub

    <Fact>
    Public Sub PdfToTiff_EveryPageInOneFile_ColourOrBitonal()
        Dim a = ThreePages()
        ' Page "0" puts every page in one multi-page TIFF. At 36 dpi, 8.5 × 36 = 306 and 11 × 36 =
        ' 396; colour is 8 bits × 3 samples = 24.
        Assert.Equal(0, Run("PdF2TiFf", a, Out("all.tif"), "0", "36", "36"))
        Assert.Equal({"306x396x24", "306x396x24", "306x396x24"}, TiffPages(Out("all.tif")))
        ' The mono verb writes 1 bit × 1 sample per pixel.
        Assert.Equal(0, Run("PdF2TiFfMoNo", a, Out("mono.tif"), "0", "36", "36"))
        Assert.Equal({"306x396x1", "306x396x1", "306x396x1"}, TiffPages(Out("mono.tif")))
    End Sub

    ''' <summary>Width x height x bits per pixel of each page of a TIFF file.</summary>
    Private Shared Function TiffPages(file As String) As String()
        Dim pages As New List(Of String)
        Using tif = BitMiracle.LibTiff.Classic.Tiff.Open(file, "r")
            ' Each pass reads one directory, which is one page. ReadDirectory returns false after
            ' the last page, which ends the loop.
            Do
                ' Reads the first value of a tag as an integer.
                Dim field = Function(tag As BitMiracle.LibTiff.Classic.TiffTag) tif.GetField(tag)(0).ToInt()
                pages.Add(field(BitMiracle.LibTiff.Classic.TiffTag.IMAGEWIDTH) & "x" & field(BitMiracle.LibTiff.Classic.TiffTag.IMAGELENGTH) & "x" &
                          field(BitMiracle.LibTiff.Classic.TiffTag.BITSPERSAMPLE) * field(BitMiracle.LibTiff.Classic.TiffTag.SAMPLESPERPIXEL))
            Loop While tif.ReadDirectory()
        End Using
        Return pages.ToArray()
    End Function

    <Fact>
    Public Sub ImagesToPdf_APagePerFrame_SizedFromTheImageOrTheResolutionGiven()
        Dim png = Out("pic.png")
        Using bmp As New Bitmap(300, 200)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.SteelBlue)
            End Using
            bmp.Save(png, ImageFormat.Png)
            bmp.Save(Out("pic.bmp"), ImageFormat.Bmp)
        End Using
        ' The BMP stores 150 dpi (5906 pixels per metre) in its header.
        Dim header = File.ReadAllBytes(Out("pic.bmp"))
        ' Past the 14-byte file header, offsets 38 and 42 hold the horizontal and vertical pixels
        ' per metre; 5906 / 39.37 ≈ 150 dpi.
        BitConverter.GetBytes(5906).CopyTo(header, 38)
        BitConverter.GetBytes(5906).CopyTo(header, 42)
        File.WriteAllBytes(Out("pic.bmp"), header)
        Assert.True(Win2PDF_Desktop.Win2PDFDesktop.TiffToPdf.convert(Out("pic.bmp"), Out("bmp.pdf"), False, 0, 0))
        ' 300 × 200 pixels at 150 dpi is 2 × 1.333 inches, which gives 144 × 96 points.
        Assert.Equal({"144x96"}, PageSizes(Out("bmp.pdf")))
        ' The PNG2PDF verb exits with 5, so the conversion is then run directly.
        Assert.Equal(5, Run("PNG2PDF", png, Out("pic.pdf")))
        Assert.True(Win2PDF_Desktop.Win2PDFDesktop.TiffToPdf.convert(png, Out("pic.pdf"), False, 0, 0))
        ' With 0, 0 the size comes from the image itself. 225 × 150 matches 96 dpi: 300 × 72 / 96
        ' = 225 and 200 × 72 / 96 = 150.
        Assert.Equal({"225x150"}, PageSizes(Out("pic.pdf")))
        ' An explicit 150, 150 gives the same 144 × 96 as the BMP that carries 150 dpi in its
        ' header.
        Assert.True(Win2PDF_Desktop.Win2PDFDesktop.TiffToPdf.convert(png, Out("pic150.pdf"), False, 150, 150))
        Assert.Equal({"144x96"}, PageSizes(Out("pic150.pdf")))
        ' Each TIFF frame becomes its own page.
        Assert.True(Win2PDF_Desktop.Win2PDFDesktop.TiffToPdf.convert(TwoFrames, Out("two.pdf"), True, 0, 0))
        Assert.Equal({"29x22", "29x22"}, PageSizes(Out("two.pdf")))
        ' A missing input file makes convert return False.
        Assert.False(Win2PDF_Desktop.Win2PDFDesktop.TiffToPdf.convert(Out("missing.png"), Out("none.pdf"), False, 0, 0))
    End Sub

    <Fact>
    Public Sub ImagePdf_RebuildsEveryPageAsAnImage()
        Assert.Equal(0, Run("ImAgEpDf", ThreePages(), Out("img.pdf"), "gray"))
        Assert.Equal({"612x792", "612x792", "612x792"}, PageSizes(Out("img.pdf")))
        ' The page sizes are kept but no page has text left, so every page was rebuilt from an
        ' image.
        Assert.Equal({"", "", ""}, Pages(Out("img.pdf")))
    End Sub
End Class
