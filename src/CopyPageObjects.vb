Imports BitMiracle.Docotic.Pdf
Imports ExternalLanguage.BidiCore
Imports System.Globalization
Imports System.Text
Imports System.IO

''' <summary>
''' Flattens a PDF by redrawing each page's paths and images onto fresh pages. Text objects are read
''' but not redrawn.
''' </summary>
Public NotInheritable Class CopyPageObjects
    ''' <summary>
    ''' Copy page objects from one PDF file page to another, prevents some crayon creation for flatten command
    ''' </summary>
    ''' <param name="SourceFile">PDF Source File</param>
    ''' <param name="DestFile">PDF Destination File</param>
    ''' <remarks></remarks>
    Public Shared Sub CopyPageOpbject_Main(ByVal SourceFile As String, ByVal DestFile As String)
        Dim sourceDoc As PdfDocument = New PdfDocument(SourceFile)
        Using sourceDoc
            Using resultDoc As PdfDocument = sourceDoc.CopyPages(0, sourceDoc.Pages.Count)
                ' Runs once per source page. The counter is not used as an index, because the next
                ' unprocessed original is always at index 0.
                For count As Integer = 0 To sourceDoc.Pages.Count - 1
                    ' We want to draw everything on page #1.
                    Dim sourcePage As PdfPage = resultDoc.Pages(0)

                    ' The new page is appended at the end. Once page 0 is removed, the flattened
                    ' pages keep the source order.
                    Dim resultPage As PdfPage = resultDoc.AddPage()
                    resultPage.Rotation = sourcePage.Rotation
                    resultPage.MediaBox = sourcePage.MediaBox

                    ' The crop box is copied only when it differs from the media box.
                    If sourcePage.CropBox <> sourcePage.MediaBox Then
                        resultPage.CropBox = sourcePage.CropBox
                    End If

                    Dim resultCanvas As PdfCanvas = resultPage.Canvas
                    ' Flattening yields form XObject and marked-content contents as separate
                    ' objects, so nested paths and images are redrawn too.
                    Dim oem As New PdfObjectExtractionOptions()
                    oem.FlattenMarkedContent = True
                    oem.FlattenXObjects = True
                    For Each obj As PdfPageObject In sourcePage.GetObjects(oem)
                        ' Every object's clip, transform, brush and pen changes happen between
                        ' this SaveState and the RestoreState below, so they never leak into the
                        ' next object.
                        resultCanvas.SaveState()

                        'Set clipping region, if it exists
                        setClipRegion(resultCanvas, obj.ClipRegion)


                        If obj.Type = PdfPageObjectType.Path Then
                            Dim path As PdfPath = DirectCast(obj, PdfPath)
                            ' The path's coordinates are in its own space, so its matrix must be
                            ' applied before the segments are appended.
                            resultCanvas.Transform(path.TransformationMatrix)

                            ' The brush is copied only for fill modes and the pen only for stroke
                            ' modes.
                            If path.PaintMode = PdfDrawMode.Fill OrElse path.PaintMode = PdfDrawMode.FillAndStroke Then
                                setBrush(resultCanvas.Brush, path.Brush)

                            End If

                            If path.PaintMode = PdfDrawMode.Stroke OrElse path.PaintMode = PdfDrawMode.FillAndStroke Then
                                setPen(resultCanvas.Pen, path.Pen)


                            End If


                            'Copy path from first page to second
                            appendPath(resultCanvas, path)


                            'Draw the path
                            drawPath(resultCanvas, path)
                        ElseIf obj.Type = PdfPageObjectType.Image Then
                            Dim imageToCopy As PdfPaintedImage = DirectCast(obj, PdfPaintedImage)

                            ' Images are positioned by translation and then their matrix, and are
                            ' drawn at the origin.
                            resultCanvas.TranslateTransform(imageToCopy.Position.X, imageToCopy.Position.Y)
                            resultCanvas.Transform(imageToCopy.TransformationMatrix)

                            setBrush(resultCanvas.Brush, imageToCopy.Brush)
                            resultCanvas.DrawImage(imageToCopy.Image, 0.0, 0.0, 0.0)

                        ElseIf obj.Type = PdfPageObjectType.Text Then
                            ' If there is form on the page then the widget is rendered to that form.
                            ' It is figuratively speaking a two-step process. First text is rendered
                            ' to a separate widget canvas and then the form is created. Once this happens
                            ' the widget will not contain the text. So we do not need to draw the text
                        End If
                        resultCanvas.RestoreState()
                    Next

                    ' Removing the original shifts the next original page to index 0.
                    resultDoc.RemovePage(0)

                Next
                resultDoc.Save(DestFile)
            End Using
        End Using

    End Sub ' main
    ''' <summary>
    ''' Page 0 exports every page; any other value is a 1-based page number. For example, page 3
    ''' gives fr=2, tt=2, ps=1.
    ''' </summary>
    Public Shared Sub ExportTextObjects(ByVal pdf As PdfDocument, ByVal DestFile As String, Optional ByVal page As Integer = 0)
        Dim fr As Integer
        Dim tt As Integer
        Dim ps As Integer
        If page = 0 Then
            fr = 0
            tt = pdf.Pages.Count - 1
            ps = pdf.Pages.Count
        Else
            fr = page - 1
            tt = page - 1
            ps = 1
        End If
        ' The file is opened for appending, so every call writes another header line after any
        ' existing content. It is closed however the export ends.
        Using file As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(DestFile, True)
            file.WriteLine("PageNum,X,Y,Text")
            ' Copies ps pages starting at fr, so count runs over source indexes, and count + 1 is the
            ' 1-based page number written.
            Using resultDoc As PdfDocument = pdf.CopyPages(fr, ps)
                For count As Integer = fr To tt
                    ' We want to draw everything on page #1.
                    Dim sourcePage As PdfPage = resultDoc.Pages(0)

                    Dim resultPage As PdfPage = resultDoc.AddPage()
                    resultPage.Rotation = sourcePage.Rotation
                    resultPage.MediaBox = sourcePage.MediaBox

                    If sourcePage.CropBox <> sourcePage.MediaBox Then
                        resultPage.CropBox = sourcePage.CropBox
                    End If

                    Dim resultCanvas As PdfCanvas = resultPage.Canvas
                    Dim oem As New PdfObjectExtractionOptions()
                    oem.FlattenMarkedContent = True
                    oem.FlattenXObjects = True
                    For Each obj As PdfPageObject In sourcePage.GetObjects(oem)
                        resultCanvas.SaveState()

                        'Set clipping region, if it exists
                        setClipRegion(resultCanvas, obj.ClipRegion)

                        If obj.Type = PdfPageObjectType.Text Then
                            Dim td As PdfTextData = DirectCast(obj, PdfTextData)
                            exportText(resultCanvas, td, resultDoc, file, count + 1)

                        End If

                        resultCanvas.RestoreState()
                    Next

                    resultDoc.RemovePage(0)
                Next
            End Using
        End Using
    End Sub ' ExportTextObjects
    ''' <summary>
    ''' Each invalid file-name character becomes "-". For example, "a:b" becomes "a-b", and "a::b"
    ''' becomes "a--b".
    ''' </summary>
    Public Shared Function ReplaceInvalidChars(ByVal filename As String) As String
        Return String.Join("-", filename.Split(System.IO.Path.GetInvalidFileNameChars()))
    End Function
    Public Shared Function StripControlChars(arg As String) As String
        Dim c As Char() = arg.ToCharArray()

        Dim s As New StringBuilder(arg.Length)
        For Each ch As Char In c
            If Char.IsControl(ch) = False Then
                s.Append(ch)
            End If

        Next

        Return s.ToString()
    End Function
    ''' <summary>
    ''' The page is a 0-based index. An index past the last page returns "".
    ''' </summary>
    Public Shared Function FindTextObject(ByVal pdf As PdfDocument, targetPosition As PdfRectangle, page As Integer) As String

        Dim s As String = ""

        Dim lastObjFound As PdfRectangle = New PdfRectangle
        Dim tobj As PdfTextData
        If page < pdf.Pages.Count Then

            For Each obj In pdf.Pages(page).GetObjects(New PdfObjectExtractionOptions() With {
                                   .FlattenMarkedContent = True,
                                   .FlattenXObjects = True
                                  })
                If obj.Type = PdfPageObjectType.Text Then
                    Dim td As PdfTextData = DirectCast(obj, PdfTextData)
                    Dim rect = targetPosition
                    ' The target area grows by 7.2 points, a tenth of an inch, on each side. Only
                    ' text pieces whose bounds fit entirely inside it are used.
                    rect.Inflate(7.2, 7.2)
                    If rect.Contains(td.Bounds) Then
                        If s.Length > 0 Then
                            tobj = td
                            ' Average character width of this piece. An empty piece makes it
                            ' non-finite, so the gap branch below never adds spaces for it.
                            Dim chrWidth As Double = tobj.Bounds.Width / tobj.GetText().Length
                            ' Some tinkering may be necessary here but basicly the Sort getObjects()
                            ' returns objects in the same order but the location on the page may
                            ' vary due to vertical (and/or horizontal (RtoL) offsets.  BidiSupport
                            ' will keep the RtoL leading space assignments to the right location.
                            ' The logic here and the space assignments are at best a novice guess.
                            Dim dist As Double = tobj.Bounds.X - (lastObjFound.X + lastObjFound.Width)
                            Dim isRtoL As Boolean = ExternalLanguage.BidiCore.RTLString.IsAnyCharacterRightToLeft(tobj.GetText())

                            ' A gap wider than half a character counts as a word break. For
                            ' example, chrWidth 5 and dist 12 give Truncate(2.4) + 1 = 3 spaces.
                            If dist > chrWidth * 0.5 Then

                                ' Assuming a word space at a minimum
                                Dim i As Integer = CInt((Math.Truncate(dist / chrWidth)) + 1)

                                While i > 0

                                    ' There is a reasonable amount of space behind or
                                    ' in front of this word.
                                    If isRtoL Then
                                        ' For right-to-left text, spaces and text are prepended,
                                        ' not appended.
                                        s = " " + s
                                    Else
                                        s += " "
                                    End If

                                    i = i - 1
                                End While
                            ElseIf dist < 0 Then

                                ' It is possible to have tiny "negative" distances between word
                                ' pieces on the same line but dont see any examples on the same
                                ' page as of today.
                                If tobj.Position.Y > lastObjFound.Y + (lastObjFound.Height * 0.5) Then
                                    ' text above or below.
                                    If isRtoL Then
                                        s = " " + s
                                    Else
                                        s += " "
                                    End If

                                End If
                            End If

                            If isRtoL Then
                                s = tobj.GetText() + s
                            Else
                                s += tobj.GetText()
                            End If
                        Else
                            s += td.GetText()
                        End If
                        ' Spacing for the next piece is measured from this piece's bounds.
                        lastObjFound = td.Bounds
                    End If
                End If
            Next
        End If
        ' The result is used as a file name: invalid characters become "-", then control
        ' characters are removed.
        Return StripControlChars(ReplaceInvalidChars(s))
    End Function
    ''' <summary>
    ''' contentfield holds "page,x,y,w,h" with comma separators. Empty input returns "".
    ''' </summary>
    Public Shared Function GetTextFromField(ByVal pdf As PdfDocument, ByVal contentfield As String) As Object
        If contentfield.Length > 0 Then
            Dim tval As String() = contentfield.Split(","c)
            ' The page is parsed outside the Try, so a non-numeric page propagates to the caller.
            Dim Page As Integer = Convert.ToInt32(tval(0))
            ' The four numbers use the invariant culture, so "." is the decimal mark. Since ","
            ' separates the fields, a comma decimal cannot be used.
            Try
                Dim fldrect As New PdfRectangle(Convert.ToDouble(tval(1), CultureInfo.InvariantCulture), Convert.ToDouble(tval(2), CultureInfo.InvariantCulture), Convert.ToDouble(tval(3), CultureInfo.InvariantCulture), Convert.ToDouble(tval(4), CultureInfo.InvariantCulture))
                Return FindTextObject(pdf, fldrect, Page)
            Catch ex As Exception
                ' logging will go on here for now ...
                DesktopModule.MyDeleteSetting("BriviRex", "Win2PDF", "PDFAutoRenameDefinedContentField")
                DesktopModule.WriteToEventLog(String.Format("win2pdf desktop gettextfromfield exception, {0}, {1}", ex.Message, ex.ToString()), EventLogEntryType.Error, "Win2PDF Desktop", "Application")
                If ex.InnerException IsNot Nothing Then

                    DesktopModule.WriteToEventLog(String.Format("win2pdf desktop inner exception, {0}", ex.InnerException.Message), EventLogEntryType.Error, "Win2PDF Desktop", "Application")

                End If
                Return ""
            End Try
        Else
            Return ""
        End If
    End Function
    'Copy clipping region from first page to second
    Private Shared Sub setClipRegion(ByVal canvas As PdfCanvas, ByVal clipRegion As PdfClipRegion)
        ' Each clip path carries its own matrix. The transform is reset before each one so it does
        ' not compound with the canvas's current matrix.
        If clipRegion.IntersectedPaths.Count <> 0 Then
            'Save the current transformation matrix
            Dim savedMatrix As PdfMatrix = canvas.TransformationMatrix
            Try
                For Each path As PdfPath In clipRegion.IntersectedPaths
                    canvas.ResetTransform()
                    canvas.Transform(path.TransformationMatrix)

                    'Copy path from first page to second
                    appendPath(canvas, path)

                    'Set clipping path
                    canvas.SetClip(path.ClipMode.Value)
                Next
            Finally
                ' Restores the matrix in effect before clipping, so the object's own transform is
                ' applied on top of it.
                canvas.ResetTransform()
                canvas.Transform(savedMatrix)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Color and pattern are overwritten only when the source has them. Opacity is always copied.
    ''' </summary>
    Private Shared Sub setBrush(ByVal dst As PdfBrush, ByVal src As PdfBrushInfo)
        Dim color As PdfColor = src.Color
        If color IsNot Nothing Then
            dst.Color = color
        End If

        dst.Opacity = src.Opacity

        Dim pattern As PdfPattern = src.Pattern
        If pattern IsNot Nothing Then
            dst.Pattern = pattern
        End If
    End Sub

    Private Shared Sub setPen(ByVal dst As PdfPen, ByVal src As PdfPenInfo)
        Dim color As PdfColor = src.Color
        If color IsNot Nothing Then
            dst.Color = color
        End If
        Dim pattern As PdfPattern = src.Pattern
        If pattern IsNot Nothing Then
            dst.Pattern = pattern
        End If
        dst.DashPattern = src.DashPattern
        dst.EndCap = src.EndCap
        dst.LineJoin = src.LineJoin
        dst.MiterLimit = src.MiterLimit
        dst.Opacity = src.Opacity
        dst.Width = src.Width
    End Sub
    ' Copy path from first page to second

    Private Shared Sub appendPath(ByVal target As PdfCanvas, ByVal path As PdfPath)
        ' Each segment sets the current position to its own start, so segments do not depend on
        ' where the previous one ended.
        For Each subpath As PdfSubpath In path.Subpaths
            For Each ps As PdfPathSegment In subpath.Segments
                Select Case ps.Type
                    Case PdfPathSegmentType.Point
                        target.CurrentPosition = (DirectCast(ps, PdfPointSegment)).Value
                        Exit Select
                    Case PdfPathSegmentType.Line
                        Dim ls As PdfLineSegment = DirectCast(ps, PdfLineSegment)

                        target.CurrentPosition = ls.Start
                        target.AppendLineTo(ls.End)
                        Exit Select
                    Case PdfPathSegmentType.Bezier
                        Dim bs As PdfBezierSegment = DirectCast(ps, PdfBezierSegment)

                        target.CurrentPosition = bs.Start
                        target.AppendCurveTo(bs.FirstControl, bs.SecondControl, bs.End)
                        Exit Select
                    Case PdfPathSegmentType.Rectangle
                        Dim rs As PdfRectangleSegment = DirectCast(ps, PdfRectangleSegment)

                        target.AppendRectangle(rs.Bounds)
                        Exit Select
                    Case PdfPathSegmentType.CloseSubpath
                        target.ClosePath()
                        Exit Select
                End Select
            Next
        Next
    End Sub

    Private Shared Sub drawPath(ByVal target As PdfCanvas, ByVal path As PdfPath)
        Select Case path.PaintMode
            Case PdfDrawMode.Fill
                target.FillPath(path.FillMode.Value)
                Exit Select
            Case PdfDrawMode.FillAndStroke
                target.FillAndStrokePath(path.FillMode.Value)
                Exit Select
            Case PdfDrawMode.Stroke
                target.StrokePath()
                Exit Select
            ' Paths that are neither filled nor stroked are discarded, so they are not left
            ' pending on the canvas.
            Case Else
                target.ResetPath()
                Exit Select
        End Select
    End Sub
    Private Shared Sub drawText(ByVal target As PdfCanvas, ByVal td As PdfTextData, ByVal pdf As PdfDocument)

        target.TextRenderingMode = td.RenderingMode
        setBrush(target.Brush, td.Brush)

        setPen(target.Pen, td.Pen)
        ' The text position is zeroed because placement comes from the translation and matrix
        ' below.
        target.TextPosition = PdfPoint.Empty
        target.FontSize = td.FontSize
        target.Font = td.Font
        target.CharacterSpacing = td.CharacterSpacing
        target.WordSpacing = td.WordSpacing
        target.TextHorizontalScaling = td.HorizontalScaling

        target.TranslateTransform(td.Position.X, td.Position.Y)
        target.Transform(td.TransformationMatrix)
        target.DrawString(td.GetCharCodes())

    End Sub
    Private Shared Sub exportText(ByVal target As PdfCanvas, ByVal td As PdfTextData, ByVal pdf As PdfDocument, ByVal file As StreamWriter, ByVal pageindex As Integer)
        ' Pieces of zero or one character are not written. Coordinates use a point whatever the
        ' culture, and text holding a comma, a quote or a line break is quoted as CSV quotes it.
        Dim text = td.GetText()
        If text.Length > 1 Then
            If text.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then text = """" + text.Replace("""", """""") + """"
            file.WriteLine(pageindex.ToString + "," + td.Position.X.ToString(CultureInfo.InvariantCulture) + "," + td.Position.Y.ToString(CultureInfo.InvariantCulture) + "," + text)
        End If

    End Sub
End Class
