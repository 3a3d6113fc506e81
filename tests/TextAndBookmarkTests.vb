Imports BitMiracle.Docotic.Pdf

''' <summary>
''' Formatted text export, content fields, content searches and bookmarks. The bookmark verbs
''' check the licence first, so they are run behind the check through Outline.
''' </summary>
Public Class TextAndBookmarkTests
    Inherits ProgramTest

    ''' <summary>
    ''' A fresh GUID per test instance keeps these registry settings apart from any other key, and
    ''' the Finally block below deletes them again.
    ''' </summary>
    Private ReadOnly printer As String = "Test " & Guid.NewGuid().ToString("N")

    Private Function Invoice() As String
        ' The tests below rely on this text: "Invoice 4711" and "Customer" above "Jane Roe" on
        ' page 1, "Terms" on page 2, and one "Total:" line on each page.
        Return MakePdf("invoice.pdf", "Invoice 4711" & vbLf & "Total: 99.50 EUR" & vbLf & "Customer" & vbLf & "Jane Roe", "Terms" & vbLf & "Total: 12.00 EUR")
    End Function

    ''' <summary>
    ''' Returns each top-level bookmark as "Title@page", or an empty array when the file has no
    ''' outline; the DirectCast throws if a root is not a document bookmark.
    ''' </summary>
    Private Shared Function Bookmarks(file As String) As String()
        Using doc = UglyToad.PdfPig.PdfDocument.Open(file)
            Dim marks As UglyToad.PdfPig.Outline.Bookmarks = Nothing
            If Not doc.TryGetBookmarks(marks) Then Return {}
            Return marks.Roots.Select(Function(m) m.Title & "@" & DirectCast(m, UglyToad.PdfPig.Outline.DocumentBookmarkNode).PageNumber).ToArray()
        End Using
    End Function

    ''' <summary>The /Count of the outline root that the catalog names; -1 when it names none.</summary>
    Private Shared Function OutlineCount(file As String) As Integer
        Using doc = UglyToad.PdfPig.PdfDocument.Open(file)
            Dim root As UglyToad.PdfPig.Tokens.IToken = Nothing
            ' A catalog without /Outlines gives -1, which is how the delete test tells that the
            ' outline is gone.
            If Not doc.Structure.Catalog.CatalogDictionary.TryGet(UglyToad.PdfPig.Tokens.NameToken.Outlines, root) Then Return -1
            ' The /Outlines entry is expected to be an indirect reference, which is resolved to
            ' the outline dictionary.
            Dim outline = DirectCast(doc.Structure.GetObject(DirectCast(root, UglyToad.PdfPig.Tokens.IndirectReferenceToken).Data).Data, UglyToad.PdfPig.Tokens.DictionaryToken)
            Return DirectCast(outline.Data("Count"), UglyToad.PdfPig.Tokens.NumericToken).Int
        End Using
    End Function

    <Fact>
    Public Sub ExtractText_FormattedTextObjects_AllPagesOrTheLastPage()
        Dim a = Invoice()
        Assert.Equal(0, Run("ExTrAcTtExT", a, Out("all.csv"), "2"))
        Dim rows = File.ReadAllLines(Out("all.csv"))
        ' The header row appears exactly once, even though two pages are exported.
        Assert.Equal(1, rows.Count(Function(r) r = "PageNum,X,Y,Text"))
        Assert.Equal(1, rows.Count(Function(r) r.StartsWith("1,") AndAlso r.EndsWith(",Invoice 4711")))
        Assert.Equal(1, rows.Count(Function(r) r.StartsWith("2,") AndAlso r.EndsWith(",Terms")))

        ' The extra "2" limits the export to the last page, so no page-1 rows remain.
        Assert.Equal(0, Run("ExTrAcTtExT", a, Out("last.csv"), "2", "2"))
        rows = File.ReadAllLines(Out("last.csv"))
        ' One row for each text-drawing operation (here one for each line).
        Assert.Equal({"Text", "Terms", "Total: 12.00 EUR"}, rows.Select(Function(r) r.Split(","c).Last()))
        ' Skip(1) leaves out the header, whose first column is "PageNum".
        Assert.True(rows.Skip(1).All(Function(r) r.StartsWith("2,")))

        ' Under a culture with a decimal comma, and with a comma in the text, a row keeps its four columns.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' German formatting uses a decimal comma, which would split a coordinate into two CSV
        ' columns if numbers followed the current culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.True(CBool(DesktopModule.DocoticExtractText(MakePdf("comma.pdf", "Total, 12.00 EUR"), Out("comma.csv"), 2)))
        Finally
            ' The thread culture is restored even on failure, so later tests see the original
            ' culture.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' The coordinates must use a dot as the decimal separator, and the text must be quoted
        ' because it contains a comma.
        Assert.Matches("^1,\d+(\.\d+)?,\d+(\.\d+)?,""Total, 12\.00 EUR""$", File.ReadAllLines(Out("comma.csv"))(1))
    End Sub

    <Fact>
    Public Sub ContentField_WritesTheTextInTheDefinedRectangle()
        Dim a = Invoice()
        Dim output As String = Nothing
        Try
            ' The verb reads the field definition stored under this printer key; with this
            ' definition it returns the first line of page 1.
            Interaction.SaveSetting("BriviRex", printer, "PDFAutoNameContentField", "0,60,70,300,25")
            Assert.Equal(0, RunOutput(output, "GETCONTENTFIELD", printer, a, ""))
            Assert.Equal("Invoice 4711", output)

            Interaction.SaveSetting("BriviRex", printer, "PDFAutoNameContentField", "0,300,400,100,50")
            ' With this second definition the verb exits with 5 and writes nothing.
            Assert.Equal(5, RunOutput(output, "SETCONTENTFIELD", printer, a, ""))
            Assert.Equal("", output)
        Finally
            Interaction.DeleteSetting("BriviRex", printer)
        End Try
        ' Once the key is deleted, the lookup fails with exit code 5 and a not-found message.
        Assert.Equal(5, RunOutput(output, "GETCONTENTFIELD", printer, a, ""))
        Assert.Contains("content field definition Not found", output)
    End Sub

    <Fact>
    Public Sub ContentSearch_SucceedsOnlyWhenTheWordIsFound()
        Dim a = Invoice()
        ' Each search verb exits with 0 when the word is found and 5 when it is not.
        Assert.Equal(0, Run("GETCONTENTSEARCH", a, "", "Total:"))
        Assert.Equal(0, Run("GETCONTENTSEARCHBELOW", a, "", "Customer", "4"))
        Assert.Equal(5, Run("GETCONTENTSEARCHES", a, "", "Discount"))
    End Sub

    <Fact>
    Public Sub SearchField_AfterTheWord_BelowIt_CutOrJoined()
        Using pdf As New PdfDocument(Invoice())
            ' With length 0 the whole rest of the line after the word is returned; with 4 it is
            ' cut to "99.5".
            Assert.Equal("99.50 EUR", AutoNameConfig.GetSearchField(pdf, "Total:", 0, False, False))
            Assert.Equal("99.5", AutoNameConfig.GetSearchField(pdf, "Total:", 4, False, False))
            ' The first flag joins the matches from both pages with a space, and the second flag
            ' takes the line below the word.
            Assert.Equal("99.50 EUR 12.00 EUR", AutoNameConfig.GetSearchField(pdf, "Total:", 0, True, False))
            Assert.Equal("Jane Roe", AutoNameConfig.GetSearchField(pdf, "Customer", 0, False, True))
            Assert.Equal("", AutoNameConfig.GetSearchField(pdf, "Discount", 0, False, False))
            Dim first = "Invoice", second = "Customer", third = ""
            ' The first two arguments are passed by reference and replaced by the values found, so
            ' "Invoice" becomes "4711" and "Customer" becomes the line below it; the empty third
            ' stays empty.
            AutoNameConfig.GetSearchFields(pdf, first, second, third, 0, 1, 0, 0, 0, 0)
            Assert.Equal({"4711", "Jane Roe", ""}, {first, second, third})
        End Using
    End Sub

    <Fact>
    Public Sub Bookmarks_AddOnAPage_AfterASearch_AndDelete()
        Dim a = Invoice()
        ' Through the command line the verb stops at the licence check with 5, so the call below
        ' goes through Outline directly.
        Assert.Equal(5, Run("ADDBOOKMARK", a, "Terms", "2", Out("b.pdf")))
        Assert.True(Outline.AddBookmark(a, "Terms", 2, Out("b.pdf")))
        Assert.Equal({"Terms@2"}, Bookmarks(Out("b.pdf")))
        ' Page 3 does not exist, so the call fails and writes no file.
        Assert.False(Outline.AddBookmark(a, "Nowhere", 3, Out("none.pdf")))
        Assert.False(File.Exists(Out("none.pdf")))

        ' The new bookmark takes the page where "Jane" is found and is appended after the existing
        ' one.
        Assert.True(Outline.AddBookmarkAfterSearch(Out("b.pdf"), "Customer", "Jane", Out("s.pdf")))
        Assert.Equal({"Terms@2", "Customer@1"}, Bookmarks(Out("s.pdf")))
        Assert.Equal(2, OutlineCount(Out("s.pdf")))
        Assert.False(Outline.AddBookmarkAfterSearch(a, "Discount", "Discount", Out("none.pdf")))
        Assert.False(File.Exists(Out("none.pdf")))

        ' Deleting removes the whole outline, so the catalog no longer names one.
        Assert.True(Outline.DeleteBookmarks(Out("s.pdf"), Out("d.pdf")))
        Assert.Empty(Bookmarks(Out("d.pdf")))
        Assert.Equal(-1, OutlineCount(Out("d.pdf")))
    End Sub
End Class
