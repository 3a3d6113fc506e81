' Manages PDF bookmarks (the outline tree) with the Docotic library. A sample routine builds a
' small nested outline. The public functions remove all bookmarks, add one top-level bookmark at a
' 1-based page, or add one at the first page whose extracted text contains a search string. Each
' public function registers license data, opens the input with the shared password from
' DesktopModule, and checks the ModifyContents permission before changing anything. Each reports
' success only when the saved output file exists and is non-empty. AddBookmarkAfterSearch drives
' AddBookmark, extracting one page at a time to a temporary text file and stopping at the first
' match.
Imports System.IO
Imports BitMiracle.Docotic
Imports BitMiracle.Docotic.Pdf

Public NotInheritable Class Outline
    Public Shared Sub Outline_Main()
        Dim inPath As String = "Outline.pdf"

        Using pdf As New PdfDocument(inPath)
            ' UseOutlines makes viewers open the document with the bookmark panel shown.
            pdf.PageMode = PdfPageMode.UseOutlines

            pdf.AddPage()
            pdf.AddPage()
            pdf.AddPage()

            ' Labels every page, including the three just added, with its 1-based number so the
            ' bookmarks below can be checked by eye.
            For i As Integer = 0 To pdf.PageCount - 1
                pdf.Pages(i).Canvas.DrawString(260, 50, "Page " + (i + 1).ToString())
            Next

            Dim root As PdfOutlineItem = pdf.OutlineRoot
            ' Bookmark targets are zero-based page indices, so index 3 is the page labelled "Page
            ' 4". Indices 3 to 5 exist only if the opened file had at least three pages before the
            ' three added ones.
            root.AddChild("Page 4", 3)
            ' AddChild returns the new item, so "Page 6" is nested under "Page 5" rather than
            ' under the root.
            root.AddChild("Page 5", 4).AddChild("Page 6", 5)

            ' Writes beside the input with ".pdf" appended, e.g. Outline.pdf.pdf, leaving the
            ' input file untouched.
            pdf.Save(inPath + ".pdf")
        End Using

        Console.WriteLine((String.Format("The output is located in {0}", Environment.CurrentDirectory)))
    End Sub

    Public Shared Function DeleteBookmarks(infile As String, outfile As String) As Boolean
        DeleteBookmarks = False

        Try
            LicenseManager.AddLicenseData("XXXXX-XXXXX-XXXXX-XXXXX-XXXXX", "Example Licensee (licensee.example)")

            Using pdf As New PdfDocument(infile, New PdfStandardDecryptionHandler(DesktopModule._password))

                If Not pdf.GrantedPermissions.ModifyContents Then
                    DisplayError("Document permissions don't allow bookmark deletion", False)
                    ' Exit Try leaves the function without reaching a Return, so it yields the
                    ' False assigned at the top.
                    Exit Try
                End If

                ' UseNone stops viewers from opening the now-empty bookmark panel.
                pdf.PageMode = PdfPageMode.UseNone
                pdf.OutlineRoot.RemoveAllChildren()

                pdf.Save(outfile)

                ' Returning inside Using still disposes the document; success means the output was
                ' written and is non-empty.
                Return _
                    File.Exists(outfile) AndAlso
                    My.Computer.FileSystem.GetFileInfo(outfile).Length > 0

            End Using
        Catch ex As Exception
            DisplayException(ex)
        End Try
    End Function

    Public Shared Function AddBookmark(infile As String, title As String, pagenum As Integer, outfile As String) As Boolean
        AddBookmark = False

        Try
            LicenseManager.AddLicenseData("XXXXX-XXXXX-XXXXX-XXXXX-XXXXX", "Example Licensee (licensee.example)")

            Using pdf As New PdfDocument(infile, New PdfStandardDecryptionHandler(DesktopModule._password))
                ' Callers pass a 1-based page, e.g. pagenum 1 becomes index 0. For a 5-page file
                ' only 1 to 5 pass the range check below; anything else saves nothing and returns
                ' False.
                pagenum -= 1
                If Not pdf.GrantedPermissions.ModifyContents Then
                    DisplayError("Document permissions don't allow adding bookmarks", False)
                    Exit Try
                End If

                If pagenum >= 0 AndAlso pagenum < pdf.PageCount Then

                    pdf.PageMode = PdfPageMode.UseOutlines

                    pdf.OutlineRoot.AddChild(title, pagenum)

                    pdf.Save(outfile)

                    Return _
                        File.Exists(outfile) AndAlso
                        My.Computer.FileSystem.GetFileInfo(outfile).Length > 0

                End If

            End Using
        Catch ex As Exception
            DisplayException(ex)
        End Try
    End Function

    Private Shared Function FindSearchText(SearchWord As String, extractfile As String) As Boolean
        ' Reads the whole extracted text; IndexOf(String) is a case-sensitive, culture-sensitive
        ' search.
        Dim fileRead = File.ReadAllText(extractfile)
        If fileRead.IndexOf(SearchWord) >= 0 Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function AddBookmarkAfterSearch(infile As String, title As String, search As String, outfile As String) As Boolean
        AddBookmarkAfterSearch = False

        Try
            LicenseManager.AddLicenseData("XXXXX-XXXXX-XXXXX-XXXXX-XXXXX", "Example Licensee (licensee.example)")

            ' An empty search string does no work and returns False.
            If search.Length > 0 Then

                For i As Integer = 1 To DesktopModule.GetNumPages(infile)

                    Dim extractfile As String = DesktopModule.MyGetTempFileName()

                    ' Passes the 1-based page number i, which is also what AddBookmark expects.
                    If DesktopModule.DocoticExtractText(infile, extractfile, 1, i) Then

                        If FindSearchText(search, extractfile) Then
                            ' Only the first matching page gets a bookmark; if no page matches,
                            ' the result stays False.
                            AddBookmarkAfterSearch = AddBookmark(infile, title, i, outfile)
                            File.Delete(extractfile)
                            Exit For
                        Else
                            File.Delete(extractfile)
                        End If

                    End If

                Next

            End If

        Catch ex As Exception
            DisplayException(ex)
        End Try
    End Function

End Class
