' Stand-in for the outside PDF library (BitMiracle.Docotic.Pdf): the members the program calls.
' Opening, page editing, document information, bookmarks, saving, encryption, watermarks and
' signatures hand on to PDFsharp (signatures made with BouncyCastle); text extraction and page
' objects hand on to PdfPig. Members that are only declared are in DocoticDeclaredOnly.vb.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Org.BouncyCastle.Asn1.X509
Imports Org.BouncyCastle.Cms
Imports Org.BouncyCastle.Crypto
Imports Org.BouncyCastle.Pkcs
Imports Org.BouncyCastle.Utilities.Collections
Imports Org.BouncyCastle.X509
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf.Annotations
Imports PdfSharp.Pdf.IO
Imports PdfSharp.Pdf.Signatures
Imports UglyToad.PdfPig.DocumentLayoutAnalysis.TextExtractor
Imports PS = PdfSharp.Pdf
Imports Pig = UglyToad.PdfPig

Namespace BitMiracle.Docotic
    Public NotInheritable Class LicenseManager
        ''' <summary>Accepted and ignored: the stand-in needs no licence.</summary>
        Public Shared Sub AddLicenseData(licenseKey As String, licensee As String)
        End Sub
    End Class
End Namespace

Namespace BitMiracle.Docotic.Pdf

    Public Enum PdfVersion
        Pdf10 = 10
        Pdf11 = 11
        Pdf12 = 12
        Pdf13 = 13
        Pdf14 = 14
        Pdf15 = 15
        Pdf16 = 16
        Pdf17 = 17
    End Enum

    Public Enum PdfEncryptionAlgorithm
        None
        Standard40Bit
        Standard128Bit
        Aes128Bit
        Aes256Bit
    End Enum

    Public Enum PdfRotation
        None = 0
        Rotate90 = 90
        Rotate180 = 180
        Rotate270 = 270
    End Enum

    Public Enum PdfPageMode
        UseNone
        UseOutlines
    End Enum

    ''' <summary>The PDF/A level a document claims in its XMP metadata.</summary>
    Public Enum PdfaConformance
        None
        PdfA1a
        PdfA1b
        PdfA2a
        PdfA2b
        PdfA2u
        PdfA3a
        PdfA3b
        PdfA3u
    End Enum

    ''' <summary>The permission bits of a PDF /P entry.</summary>
    <Flags>
    Public Enum PdfPermissionFlags
        Everything = &HF3C
    End Enum

    Public Class IncorrectPasswordException
        Inherits Exception
        Public Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class UnexpectedStructureException
        Inherits Exception
        Public Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public NotInheritable Class PdfStandardDecryptionHandler
        Friend ReadOnly Password As String
        Public Sub New(password As String)
            Me.Password = If(password, "")
        End Sub
    End Class

    Public NotInheritable Class PdfPermissions
        Private Const Print As Integer = 4, Modify As Integer = 8, Copy As Integer = 16, Assemble As Integer = 1024

        Friend Sub New(flags As PdfPermissionFlags, isOwner As Boolean)
            Me.Flags = flags
            Me.IsOwner = isOwner
        End Sub

        Public Property Flags As PdfPermissionFlags
        Public ReadOnly Property IsOwner As Boolean
        Public ReadOnly Property PrintDocument As Boolean
            Get
                Return (Flags And Print) <> 0
            End Get
        End Property
        Public ReadOnly Property ModifyContents As Boolean
            Get
                Return (Flags And Modify) <> 0
            End Get
        End Property
        Public ReadOnly Property CopyContents As Boolean
            Get
                Return (Flags And Copy) <> 0
            End Get
        End Property
        Public ReadOnly Property AssembleDocument As Boolean
            Get
                Return (Flags And Assemble) <> 0
            End Get
        End Property
    End Class

    Public Class PdfEncryptionInfo
        Friend Sub New(algorithm As PdfEncryptionAlgorithm)
            Me.Algorithm = algorithm
        End Sub
        Public ReadOnly Property Algorithm As PdfEncryptionAlgorithm
    End Class

    ''' <summary>Encryption by passwords (the /Standard security handler).</summary>
    Public NotInheritable Class PdfStandardEncryptionInfo
        Inherits PdfEncryptionInfo
        Friend Sub New(algorithm As PdfEncryptionAlgorithm, userPermissions As PdfPermissions)
            MyBase.New(algorithm)
            Me.UserPermissions = userPermissions
        End Sub
        ''' <summary>What the user password grants (the /P entry), whichever password opens the file.</summary>
        Public ReadOnly Property UserPermissions As PdfPermissions
    End Class

    Public NotInheritable Class PdfTextExtractionOptions
        Public Property WithFormatting As Boolean = True
        Public Property SkipInvisibleText As Boolean
    End Class

    Public NotInheritable Class PdfSaveOptions
        ''' <summary>When False, the Creator set in Info is written as it is (an empty one when none is set).</summary>
        Public Property UpdateCreator As Boolean = True
        ''' <summary>When False, the Producer set in Info is written as it is.</summary>
        Public Property UpdateProducer As Boolean = True
        Public Property ProducePdfA As Boolean
        ''' <summary>Accepted; PDFsharp writes a classic cross-reference table either way.</summary>
        Public Property UseObjectStreams As Boolean = True
        ''' <summary>The version written in the file header; Nothing keeps the document's.</summary>
        Public Property Version As PdfVersion?
        Public Property EncryptionHandler As PdfStandardEncryptionHandler
    End Class

    Partial Public NotInheritable Class PdfDocument
        Implements IDisposable

        Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)
        Private _doc As PS.PdfDocument
        ' Unencrypted bytes that _doc was read from; stale once _changed is set.
        Private _bytes As Byte()
        Private _changed As Boolean
        Private ReadOnly _source As Byte()
        Private ReadOnly _password As String = ""
        Private ReadOnly _version As Integer
        Private ReadOnly _permissions As New PdfPermissions(PdfPermissionFlags.Everything, True)
        Private _modifiedDate As Date?
        Private _modifiedDateRead As Boolean
        Private _pig As Pig.PdfDocument
        Private ReadOnly _pages As New List(Of PdfPage)

        ''' <summary>A new document with one empty page.</summary>
        Public Sub New()
            Me.New(New PS.PdfDocument())
            AddPage()
        End Sub

        Public Sub New(path As String)
            Me.New(path, New PdfStandardDecryptionHandler(""))
        End Sub

        Public Sub New(path As String, handler As PdfStandardDecryptionHandler)
            _source = File.ReadAllBytes(path)
            _password = If(handler Is Nothing, "", handler.Password)
            Dim header = Regex.Match(Latin1.GetString(_source, 0, Math.Min(_source.Length, 1024)), "%PDF-(\d)\.(\d)")
            If Not header.Success Then
                Throw New UnexpectedStructureException("Unexpected PDF structure: no PDF header in " & path, Nothing)
            End If
            Dim encrypt = EncryptDictionary(_source)
            If encrypt IsNot Nothing Then BlankSignatureContents(_source)
            Try
                _doc = PdfReader.Open(New MemoryStream(_source), _password, PdfDocumentOpenMode.Modify)
                If encrypt Is Nothing Then _bytes = _source
            Catch ex As PdfReaderException When encrypt IsNot Nothing
                ' PDFsharp edits only with the owner password: with the user password, the pages
                ' go into a new document and the /P entry limits what is granted.
                Dim imported As PS.PdfDocument
                Try
                    imported = PdfReader.Open(New MemoryStream(_source), _password, PdfDocumentOpenMode.Import)
                Catch ex2 As PdfReaderException
                    Throw New IncorrectPasswordException("The password is incorrect: " & ex2.Message, ex2)
                End Try
                _doc = New PS.PdfDocument()
                For Each page As PS.PdfPage In imported.Pages
                    _doc.AddPage(page)
                Next
                For Each key In {"/Title", "/Author", "/Subject", "/Keywords", "/Creator", "/Producer", "/CreationDate", "/ModDate"}
                    If imported.Info.Elements.ContainsKey(key) Then _doc.Info.Elements(key) = imported.Info.Elements(key).Clone()
                Next
                _changed = True
                _permissions = UserPermissions(encrypt)
            Catch ex As Exception When Not TypeOf ex Is IncorrectPasswordException
                Throw New UnexpectedStructureException("Unexpected PDF structure: " & ex.Message, ex)
            End Try
            _version = CInt(header.Groups(1).Value) * 10 + CInt(header.Groups(2).Value)
            Dim catalogVersion = Regex.Match(_doc.Internals.Catalog.Elements.GetName("/Version"), "(\d)\.(\d)")
            If catalogVersion.Success Then _version = Math.Max(_version, CInt(catalogVersion.Groups(1).Value) * 10 + CInt(catalogVersion.Groups(2).Value))
            BindPages()
        End Sub

        ''' <summary>
        ''' Opens a file that needs no certificate: the stand-in cannot decrypt with a certificate, and
        ''' refuses a file encrypted for one (an /Encrypt dictionary whose /Filter is not /Standard).
        ''' </summary>
        Public Sub New(path As String, handler As PdfPublicKeyDecryptionHandler)
            Me.New(path, PdfPublicKeyDecryptionHandler.Check(path))
        End Sub

        Private Sub New(doc As PS.PdfDocument)
            _doc = doc
            _version = doc.Version
            _changed = True
            BindPages()
        End Sub

        Friend ReadOnly Property Inner As PS.PdfDocument
            Get
                Return _doc
            End Get
        End Property

        Private Sub BindPages()
            _pages.Clear()
            For Each page As PS.PdfPage In _doc.Pages
                _pages.Add(New PdfPage(Me, page))
            Next
        End Sub

        ''' <summary>Called by every change that alters pages or their content.</summary>
        Friend Sub MarkChanged()
            _changed = True
            If _pig IsNot Nothing Then _pig.Dispose()
            _pig = Nothing
        End Sub

#Region "Encryption dictionary"

        ''' <summary>The text of the file's /Encrypt dictionary, or Nothing when it has none.</summary>
        Friend Shared Function EncryptDictionary(bytes As Byte()) As String
            Dim text = Latin1.GetString(bytes)
            Dim refs = Regex.Matches(text, "/Encrypt\s*(\d+)\s+(\d+)\s+R")
            If refs.Count = 0 Then
                Dim direct = Regex.Match(text, "/Encrypt\s*(<<.*?>>)", RegexOptions.Singleline)
                Return If(direct.Success, direct.Groups(1).Value, Nothing)
            End If
            Dim last = refs(refs.Count - 1)
            Dim objects = Regex.Matches(text, "(?<!\d)" & last.Groups(1).Value & "\s+" & last.Groups(2).Value & "\s+obj\b(.*?)endobj", RegexOptions.Singleline)
            Return If(objects.Count = 0, "", objects(objects.Count - 1).Groups(1).Value)
        End Function

        ''' <summary>
        ''' Signatures' /Contents are not encrypted, but PDFsharp decrypts them as it reads and fails:
        ''' each becomes an empty string, blanks keeping the offsets.
        ''' </summary>
        Private Shared Sub BlankSignatureContents(bytes As Byte())
            Dim text = Latin1.GetString(bytes)
            For Each signature As Match In Regex.Matches(text, "\bobj\b(?:(?!endobj).)*?/ByteRange(?:(?!endobj).)*?endobj", RegexOptions.Singleline)
                For Each contents As Match In Regex.Matches(signature.Value, "/Contents\s*<[0-9A-Fa-f\s]*>")
                    Dim blank = "/Contents<>".PadRight(contents.Length)
                    Latin1.GetBytes(blank, 0, blank.Length, bytes, signature.Index + contents.Index)
                Next
            Next
        End Sub

        ''' <summary>What an /Encrypt dictionary's /P entry grants.</summary>
        Private Shared Function UserPermissions(encrypt As String) As PdfPermissions
            Dim flags = CInt(DictionaryNumber(encrypt, "P", -1) And PdfPermissionFlags.Everything)
            ' Revision 2 has no assembly bit: modifying covers it.
            If DictionaryNumber(encrypt, "R", 2) = 2 AndAlso (flags And 8) <> 0 Then flags = flags Or 1024
            Return New PdfPermissions(flags, False)
        End Function

        Private Shared Function DictionaryNumber(dictionary As String, key As String, fallback As Long) As Long
            Dim m = Regex.Match(dictionary, "/" & key & "\s*(-?\d+)")
            Return If(m.Success, CLng(m.Groups(1).Value), fallback)
        End Function

        ''' <summary>Nothing when the file is not encrypted.</summary>
        Public Shared Function GetEncryptionInfo(path As String) As PdfEncryptionInfo
            Dim bytes = File.ReadAllBytes(path)
            If Not Latin1.GetString(bytes, 0, Math.Min(bytes.Length, 1024)).Contains("%PDF-") Then
                Throw New UnexpectedStructureException("Unexpected PDF structure: no PDF header in " & path, Nothing)
            End If
            Dim dictionary = EncryptDictionary(bytes)
            If dictionary Is Nothing Then Return Nothing
            Dim algorithm As PdfEncryptionAlgorithm
            Select Case DictionaryNumber(dictionary, "V", 0)
                Case 2
                    algorithm = If(DictionaryNumber(dictionary, "Length", 40) > 40, PdfEncryptionAlgorithm.Standard128Bit, PdfEncryptionAlgorithm.Standard40Bit)
                Case 4
                    algorithm = If(dictionary.Contains("/AESV2"), PdfEncryptionAlgorithm.Aes128Bit, PdfEncryptionAlgorithm.Standard128Bit)
                Case 5
                    algorithm = PdfEncryptionAlgorithm.Aes256Bit
                Case Else
                    algorithm = PdfEncryptionAlgorithm.Standard40Bit
            End Select
            If Regex.IsMatch(dictionary, "/Filter\s*/Standard\b") Then Return New PdfStandardEncryptionInfo(algorithm, UserPermissions(dictionary))
            Return New PdfEncryptionInfo(algorithm)
        End Function

#End Region

#Region "Pages"

        Public ReadOnly Property Pages As PdfPageCollection
            Get
                Return New PdfPageCollection(_pages)
            End Get
        End Property

        Public ReadOnly Property PageCount As Integer
            Get
                Return _pages.Count
            End Get
        End Property

        Public Function AddPage() As PdfPage
            Return InsertPage(_pages.Count)
        End Function

        Public Function InsertPage(index As Integer) As PdfPage
            Dim page As New PdfPage(Me, _doc.InsertPage(index))
            _pages.Insert(index, page)
            MarkChanged()
            Return page
        End Function

        Public Sub RemovePage(index As Integer)
            RemovePages(index, 1)
        End Sub

        Public Sub RemovePages(index As Integer, count As Integer)
            For i As Integer = 1 To count
                _doc.Pages.RemoveAt(index)
                _pages.RemoveAt(index)
            Next
            MarkChanged()
        End Sub

        ''' <summary>A new document holding copies of count pages starting at index.</summary>
        Public Function CopyPages(index As Integer, count As Integer) As PdfDocument
            If index < 0 OrElse count < 0 OrElse index + count > _pages.Count Then Throw New ArgumentOutOfRangeException(NameOf(index))
            Dim source = PdfReader.Open(New MemoryStream(CurrentBytes()), PdfDocumentOpenMode.Import)
            Dim target As New PS.PdfDocument()
            target.Version = Math.Max(12, Math.Min(20, _version))
            For i As Integer = index To index + count - 1
                target.AddPage(source.Pages(i))
            Next
            Return New PdfDocument(target)
        End Function

        ''' <summary>Adds all pages of another PDF file at the end.</summary>
        Public Sub Append(path As String)
            Dim source As PS.PdfDocument
            Try
                source = PdfReader.Open(New MemoryStream(File.ReadAllBytes(path)), "", PdfDocumentOpenMode.Import)
            Catch ex As PdfReaderException When ex.Message.ToLowerInvariant().Contains("password")
                Throw New IncorrectPasswordException("The password is incorrect: " & ex.Message, ex)
            Catch ex As Exception
                Throw New UnexpectedStructureException("Unexpected PDF structure: " & ex.Message, ex)
            End Try
            For Each page As PS.PdfPage In source.Pages
                _pages.Add(New PdfPage(Me, _doc.AddPage(page)))
            Next
            MarkChanged()
        End Sub

        ''' <summary>A form of page (of this or another document) as it is now, to draw with PdfCanvas.DrawXObject.</summary>
        Public Function CreateXObject(page As PdfPage) As PdfXObject
            Dim form = XPdfForm.FromStream(New MemoryStream(page.Owner.CurrentBytes()))
            form.PageNumber = page.Owner._pages.IndexOf(page) + 1
            Return New PdfXObject(form)
        End Function

        ''' <summary>Nothing to do: PDFsharp drops unreachable objects when it saves.</summary>
        Public Sub RemoveUnusedResources()
        End Sub

#End Region

#Region "Document properties"

        Public ReadOnly Property Info As New PdfInfo(Me)

        Public ReadOnly Property GrantedPermissions As PdfPermissions
            Get
                Return _permissions
            End Get
        End Property

        ''' <summary>The version the file was opened with (header, or the catalog's /Version if higher).</summary>
        Public ReadOnly Property Version As PdfVersion
            Get
                Return CType(Math.Max(10, Math.Min(17, _version)), PdfVersion)
            End Get
        End Property

        Public Property PageMode As PdfPageMode
            Get
                Return If(_doc.PageMode = PS.PdfPageMode.UseOutlines, PdfPageMode.UseOutlines, PdfPageMode.UseNone)
            End Get
            Set(value As PdfPageMode)
                _doc.PageMode = If(value = PdfPageMode.UseOutlines, PS.PdfPageMode.UseOutlines, PS.PdfPageMode.UseNone)
            End Set
        End Property

        Public ReadOnly Property OutlineRoot As New PdfOutlineItem(Me, Nothing)

        ''' <summary>Reads the pdfaid entries of the XMP metadata.</summary>
        Public Function GetPdfaConformance() As PdfaConformance
            Dim metadata = _doc.Internals.Catalog.Elements.GetDictionary("/Metadata")
            If metadata Is Nothing OrElse metadata.Stream Is Nothing Then Return PdfaConformance.None
            Dim xmp = Encoding.UTF8.GetString(metadata.Stream.UnfilteredValue)
            Dim part = Regex.Match(xmp, "pdfaid:part\s*(?:=\s*[""']|>)\s*(\d)")
            Dim level = Regex.Match(xmp, "pdfaid:conformance\s*(?:=\s*[""']|>)\s*([ABUabu])")
            If Not part.Success Then Return PdfaConformance.None
            Dim name = "PdfA" & part.Groups(1).Value & If(level.Success, level.Groups(1).Value.ToLowerInvariant(), "b")
            Dim result As PdfaConformance
            Return If([Enum].TryParse(name, result), result, PdfaConformance.PdfA1b)
        End Function

        ''' <summary>Nothing to do: PDFsharp writes XMP metadata from Info when it saves.</summary>
        Public Sub SyncMetadata(Optional updateModificationDate As Boolean = True)
        End Sub

        ''' <summary>The modification date stored in the opened file (PDFsharp resets it on opening).</summary>
        Friend Function OriginalModifiedDate() As Date?
            If Not _modifiedDateRead Then
                _modifiedDateRead = True
                If _source Is Nothing Then
                    _modifiedDate = Nothing
                Else
                    Dim original = PdfReader.Open(New MemoryStream(_source), _password, PdfDocumentOpenMode.Import)
                    If original.Info.Elements.ContainsKey("/ModDate") Then _modifiedDate = original.Info.ModificationDate
                End If
            End If
            Return _modifiedDate
        End Function

#End Region

#Region "Saving"

        Public Sub Save(path As String)
            Save(path, New PdfSaveOptions())
        End Sub

        Public Sub Save(path As String, options As PdfSaveOptions)
            File.WriteAllBytes(path, Write(options, Nothing, Nothing))
        End Sub

        ''' <summary>
        ''' Saves the document with a detached PKCS#7 signature (SHA-256). The certificate is read first,
        ''' so a missing file (FileNotFoundException) or one that cannot be read with the password
        ''' (DigitalSignatureException) leaves path untouched.
        ''' </summary>
        Public Sub SignAndSave(options As PdfSigningOptions, path As String, saveOptions As PdfSaveOptions)
            Dim signer As New PfxSigner(options.CertificatePath, options.Password)
            File.WriteAllBytes(path, Write(saveOptions, options, signer))
        End Sub

        ''' <summary>
        ''' The bytes of the document as options ask. Encrypting and signing work on a copy read back
        ''' from the plain bytes, since PDFsharp writes a document only once.
        ''' </summary>
        Private Function Write(options As PdfSaveOptions, signing As PdfSigningOptions, signer As PfxSigner) As Byte()
            If options Is Nothing Then options = New PdfSaveOptions()
            If options.ProducePdfA Then
                ' PDFsharp 6.2.4 writes its own of these and fails on those read from a file.
                _doc.Internals.Catalog.Elements.Remove("/ViewerPreferences")
                _doc.Internals.Catalog.Elements.Remove("/OutputIntents")
                _doc.SetPdfA()
            End If
            ' PDFsharp writes its own Creator where the document has none.
            If Not options.UpdateCreator AndAlso Not _doc.Info.Elements.ContainsKey("/Creator") Then _doc.Info.Elements.SetString("/Creator", "")
            Dim keepProducer = Not options.UpdateProducer
            Dim bytes = Snapshot(keepProducer)
            Dim encryption = options.EncryptionHandler
            If encryption IsNot Nothing AndAlso encryption.Algorithm = PdfEncryptionAlgorithm.None Then encryption = Nothing
            If encryption IsNot Nothing OrElse signer IsNot Nothing Then
                Dim producer = _doc.Info.Producer
                Using doc = PdfReader.Open(New MemoryStream(bytes), PdfDocumentOpenMode.Modify), stream As New MemoryStream()
                    If encryption IsNot Nothing Then encryption.Apply(doc)
                    If signer IsNot Nothing Then
                        ' The Producer goes back into the written bytes before they are signed; encrypted
                        ' output keeps PDFsharp's.
                        If keepProducer AndAlso encryption Is Nothing Then signer.BeforeSigning = Sub() RestoreProducer(stream.GetBuffer(), producer)
                        DigitalSignatureHandler.ForDocument(doc, signer, SignatureSettings(signing, signer))
                    End If
                    doc.Save(stream, False)
                    bytes = stream.ToArray()
                End Using
            End If
            If options.Version.HasValue Then
                bytes = CType(bytes.Clone(), Byte())
                bytes(5) = CByte(AscW("0"c) + CInt(options.Version.Value) \ 10)
                bytes(7) = CByte(AscW("0"c) + CInt(options.Version.Value) Mod 10)
            End If
            Return bytes
        End Function

        ''' <summary>PDFsharp's settings for a signature; the field's rectangle goes from top-left to PDF coordinates.</summary>
        Private Function SignatureSettings(options As PdfSigningOptions, signer As PfxSigner) As DigitalSignatureOptions
            Dim field = options.Field
            Dim rectangle As New XRect()
            If field IsNot Nothing Then
                Dim box = field.Page.Inner.MediaBox
                rectangle = New XRect(box.X1 + field.Bounds.X, box.Y2 - field.Bounds.Y - field.Bounds.Height, field.Bounds.Width, field.Bounds.Height)
            End If
            Return New DigitalSignatureOptions With {
                .Reason = If(options.Reason, ""), .Location = If(options.Location, ""), .ContactInfo = If(options.ContactInfo, ""),
                .AppearanceHandler = New SignatureAppearance(options, signer.CertificateName),
                .PageIndex = If(field Is Nothing, 0, _pages.IndexOf(field.Page)), .Rectangle = rectangle}
        End Function

        ''' <summary>Unencrypted bytes of the document as it is now.</summary>
        Friend Function CurrentBytes() As Byte()
            If _bytes Is Nothing OrElse _changed Then Snapshot(True)
            Return _bytes
        End Function

        ''' <summary>
        ''' Writes the document and reads the result back, since PDFsharp writes a document only once.
        ''' keepProducer undoes PDFsharp's own Producer entry.
        ''' </summary>
        Private Function Snapshot(keepProducer As Boolean) As Byte()
            Dim producer = _doc.Info.Producer
            Dim bytes As Byte()
            Using stream As New MemoryStream()
                _doc.Save(stream, False)
                bytes = stream.ToArray()
            End Using
            If keepProducer Then RestoreProducer(bytes, producer)
            _doc.Dispose()
            _doc = PdfReader.Open(New MemoryStream(bytes), PdfDocumentOpenMode.Modify)
            For i As Integer = 0 To _pages.Count - 1
                _pages(i).Inner = _doc.Pages(i)
            Next
            _bytes = bytes
            _changed = False
            Return bytes
        End Function

        ''' <summary>
        ''' PDFsharp writes its own name as Producer (with the set one as "Original"), in Info and XMP.
        ''' Both are overwritten in place with the set value, padded with blanks so offsets stay valid.
        ''' </summary>
        Private Shared Sub RestoreProducer(bytes As Byte(), producer As String)
            If producer.StartsWith(PdfSharp.PdfSharpProductVersionInformation.Title, StringComparison.Ordinal) Then Return
            Dim written = PdfSharp.PdfSharpProductVersionInformation.Creator & If(producer = "", "", " (Original: " & producer & ")")
            Dim xml = Function(s As String) s.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
            Replace(bytes, "/Producer" & PdfLiteral(written), "/Producer" & PdfLiteral(producer), Latin1)
            Replace(bytes, "<pdf:Producer>" & xml(written) & "</pdf:Producer>", "<pdf:Producer>" & xml(producer) & "</pdf:Producer>", Encoding.UTF8)
        End Sub

        Private Shared Function PdfLiteral(s As String) As String
            If s.Any(Function(c) AscW(c) > 255) Then
                Return "<FEFF" & String.Concat(s.Select(Function(c) AscW(c).ToString("X4"))) & ">"
            End If
            Return "(" & s.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ")"
        End Function

        Private Shared Sub Replace(bytes As Byte(), find As String, replacement As String, encoding As Encoding)
            Dim findBytes = encoding.GetBytes(find)
            Dim newBytes = encoding.GetBytes(replacement)
            If newBytes.Length > findBytes.Length Then Return
            Dim text = Latin1.GetString(bytes)
            Dim at = text.IndexOf(Latin1.GetString(findBytes), StringComparison.Ordinal)
            While at >= 0
                Array.Copy(newBytes, 0, bytes, at, newBytes.Length)
                For i As Integer = newBytes.Length To findBytes.Length - 1
                    bytes(at + i) = 32
                Next
                at = text.IndexOf(Latin1.GetString(findBytes), at + findBytes.Length, StringComparison.Ordinal)
            End While
        End Sub

#End Region

#Region "Text"

        Friend Function TextPage(page As PdfPage) As Pig.Content.Page
            If _pig Is Nothing Then _pig = Pig.PdfDocument.Open(CurrentBytes())
            Return _pig.GetPage(_pages.IndexOf(page) + 1)
        End Function

#End Region

        Public Sub Dispose() Implements IDisposable.Dispose
            If _pig IsNot Nothing Then _pig.Dispose()
            _pig = Nothing
            _doc.Dispose()
        End Sub
    End Class

    Public NotInheritable Class PdfPageCollection
        Implements IEnumerable(Of PdfPage)

        Private ReadOnly _pages As List(Of PdfPage)

        Friend Sub New(pages As List(Of PdfPage))
            _pages = pages
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As PdfPage
            Get
                Return _pages(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _pages.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of PdfPage) Implements IEnumerable(Of PdfPage).GetEnumerator
            Return _pages.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>Document information; dates are Nothing when the file has none.</summary>
    Public NotInheritable Class PdfInfo
        Private ReadOnly _owner As PdfDocument

        Friend Sub New(owner As PdfDocument)
            _owner = owner
        End Sub

        Private ReadOnly Property Info As PS.PdfDocumentInformation
            Get
                Return _owner.Inner.Info
            End Get
        End Property

        Public Property Author As String
            Get
                Return Info.Author
            End Get
            Set(value As String)
                Info.Author = value
            End Set
        End Property

        Public Property Title As String
            Get
                Return Info.Title
            End Get
            Set(value As String)
                Info.Title = value
            End Set
        End Property

        Public Property Subject As String
            Get
                Return Info.Subject
            End Get
            Set(value As String)
                Info.Subject = value
            End Set
        End Property

        Public Property Keywords As String
            Get
                Return Info.Keywords
            End Get
            Set(value As String)
                Info.Keywords = value
            End Set
        End Property

        Public Property Creator As String
            Get
                Return Info.Creator
            End Get
            Set(value As String)
                Info.Creator = value
            End Set
        End Property

        Public Property Producer As String
            Get
                Return Info.Producer
            End Get
            Set(value As String)
                Info.Elements.SetString("/Producer", If(value, ""))
            End Set
        End Property

        Public ReadOnly Property CreationDate As Date?
            Get
                If Not Info.Elements.ContainsKey("/CreationDate") Then Return Nothing
                Return Info.CreationDate
            End Get
        End Property

        Public ReadOnly Property ModifiedDate As Date?
            Get
                Return _owner.OriginalModifiedDate()
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A rectangle in points. Page boxes (MediaBox, CropBox) are in PDF coordinates, X and Y being
    ''' the lower left corner; page objects' bounds and the areas searched for text are in points from
    ''' the page's top left corner with y growing downward, X and Y being the top left corner.
    ''' </summary>
    Public Structure PdfRectangle
        Public Sub New(x As Double, y As Double, width As Double, height As Double)
            Me.X = x
            Me.Y = y
            Me.Width = width
            Me.Height = height
        End Sub

        Public Property X As Double
        Public Property Y As Double
        Public Property Width As Double
        Public Property Height As Double

        Public Sub Inflate(dx As Double, dy As Double)
            X -= dx
            Y -= dy
            Width += 2 * dx
            Height += 2 * dy
        End Sub

        Public Function Contains(other As PdfRectangle) As Boolean
            Return other.X >= X AndAlso other.Y >= Y AndAlso other.X + other.Width <= X + Width AndAlso other.Y + other.Height <= Y + Height
        End Function

        ''' <summary>True when the two overlap or touch.</summary>
        Friend Function IntersectsWith(other As PdfRectangle) As Boolean
            Return other.X <= X + Width AndAlso X <= other.X + other.Width AndAlso other.Y <= Y + Height AndAlso Y <= other.Y + other.Height
        End Function

        Public Shared Operator =(a As PdfRectangle, b As PdfRectangle) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Width = b.Width AndAlso a.Height = b.Height
        End Operator

        Public Shared Operator <>(a As PdfRectangle, b As PdfRectangle) As Boolean
            Return Not a = b
        End Operator

        Friend Shared Function FromPdfSharp(r As PS.PdfRectangle) As PdfRectangle
            Return New PdfRectangle(r.X1, r.Y1, r.Width, r.Height)
        End Function

        Friend Function ToPdfSharp() As PS.PdfRectangle
            Return New PS.PdfRectangle(New XPoint(X, Y), New XPoint(X + Width, Y + Height))
        End Function

        ''' <summary>
        ''' The upright box around PdfPig rectangles (which may be turned), from the page's top left
        ''' corner, rounded like PdfPoint.FromPig.
        ''' </summary>
        Friend Shared Function FromPig(boxes As IEnumerable(Of Pig.Core.PdfRectangle), pageHeight As Double) As PdfRectangle
            Dim corners = boxes.SelectMany(Function(r) {r.TopLeft, r.TopRight, r.BottomLeft, r.BottomRight}).Select(Function(c) PdfPoint.FromPig(c, pageHeight)).ToList()
            Dim left = corners.Min(Function(c) c.X), top = corners.Min(Function(c) c.Y)
            Return New PdfRectangle(left, top, Math.Round(corners.Max(Function(c) c.X) - left, 3), Math.Round(corners.Max(Function(c) c.Y) - top, 3))
        End Function
    End Structure

    Public Structure PdfPoint
        Public Shared ReadOnly Empty As New PdfPoint()
        Public Property X As Double
        Public Property Y As Double

        ''' <summary>
        ''' A PdfPig page point, from the page's top left corner; rounded to a thousandth of a point so
        ''' that the flip leaves no binary fractions such as 83.1559999999999.
        ''' </summary>
        Friend Shared Function FromPig(p As Pig.Core.PdfPoint, pageHeight As Double) As PdfPoint
            Return New PdfPoint With {.X = Math.Round(p.X, 3), .Y = Math.Round(pageHeight - p.Y, 3)}
        End Function
    End Structure

    Partial Public NotInheritable Class PdfPage
        Private ReadOnly _owner As PdfDocument

        Friend Sub New(owner As PdfDocument, page As PS.PdfPage)
            _owner = owner
            Inner = page
        End Sub

        Friend Property Inner As PS.PdfPage

        Friend ReadOnly Property Owner As PdfDocument
            Get
                Return _owner
            End Get
        End Property

        ''' <summary>The media box width in points (rotation does not swap width and height).</summary>
        Public ReadOnly Property Width As Double
            Get
                Return Inner.Width.Point
            End Get
        End Property

        Public ReadOnly Property Height As Double
            Get
                Return Inner.Height.Point
            End Get
        End Property

        Public Property Rotation As PdfRotation
            Get
                Return CType(((Inner.Rotate Mod 360) + 360) Mod 360, PdfRotation)
            End Get
            Set(value As PdfRotation)
                Inner.Rotate = CInt(value)
                _owner.MarkChanged()
            End Set
        End Property

        Public Property MediaBox As PdfRectangle
            Get
                Return PdfRectangle.FromPdfSharp(Inner.MediaBox)
            End Get
            Set(value As PdfRectangle)
                Inner.MediaBox = value.ToPdfSharp()
                _owner.MarkChanged()
            End Set
        End Property

        ''' <summary>The crop box, or the media box when the page has none.</summary>
        Public Property CropBox As PdfRectangle
            Get
                Return If(Inner.HasCropBox, PdfRectangle.FromPdfSharp(Inner.CropBox), MediaBox)
            End Get
            Set(value As PdfRectangle)
                Inner.CropBox = value.ToPdfSharp()
                _owner.MarkChanged()
            End Set
        End Property

        Public ReadOnly Property Canvas As PdfCanvas
            Get
                Return New PdfCanvas(Me)
            End Get
        End Property

        ''' <summary>
        ''' The text in content order, its last line ended like the others so that pages written one
        ''' after another stay apart; options.WithFormatting gives GetTextWithFormatting.
        ''' </summary>
        Public Function GetText(options As PdfTextExtractionOptions) As String
            If options IsNot Nothing AndAlso options.WithFormatting Then Return GetTextWithFormatting()
            Dim text = ContentOrderTextExtractor.GetText(_owner.TextPage(Me))
            Return If(text.Length = 0 OrElse text.EndsWith(vbLf), text, text & vbCrLf)
        End Function

        ''' <summary>The text line by line, top to bottom, with the words of a line left to right; each line ends in a line break.</summary>
        Public Function GetTextWithFormatting() As String
            Dim words = _owner.TextPage(Me).GetWords().Where(Function(w) w.Text.Trim().Length > 0).
                OrderByDescending(Function(w) w.BoundingBox.Bottom).ThenBy(Function(w) w.BoundingBox.Left).ToList()
            Dim lines As New List(Of List(Of Pig.Content.Word))
            Dim baseline As Double = Double.NaN
            For Each word In words
                If lines.Count = 0 OrElse Math.Abs(word.BoundingBox.Bottom - baseline) > Math.Max(1.0, word.BoundingBox.Height / 2) Then
                    lines.Add(New List(Of Pig.Content.Word))
                    baseline = word.BoundingBox.Bottom
                End If
                lines(lines.Count - 1).Add(word)
            Next
            Return String.Concat(lines.Select(Function(line) String.Join(" ", line.OrderBy(Function(w) w.BoundingBox.Left).Select(Function(w) w.Text)) & vbCrLf))
        End Function

        ''' <summary>
        ''' The painted paths in drawing order, then the text of each text-drawing operation (blank
        ''' ones left out) in content order, all in points from the top left corner of the page as displayed (after /Rotate). Each
        ''' object's clip region holds the page's clipping paths whose bounds overlap its own. Images
        ''' are not included. Form XObjects and marked content always come flattened, whatever the
        ''' options say.
        ''' </summary>
        Public Function GetObjects(options As PdfObjectExtractionOptions) As IList(Of PdfPageObject)
            Dim page = _owner.TextPage(Me)
            Dim height = page.Height
            Dim clips = page.Paths.Where(Function(p) p.IsClipping).Select(Function(p) New PdfPath(p, height, PdfClipRegion.Empty)).ToList()
            Dim regionOf = Function(bounds As PdfRectangle?) New PdfClipRegion(
                clips.Where(Function(c) bounds.HasValue AndAlso c.Bounds.HasValue AndAlso c.Bounds.Value.IntersectsWith(bounds.Value)).ToList())
            Dim objects As New List(Of PdfPageObject)
            For Each path In page.Paths.Where(Function(p) Not p.IsClipping AndAlso (p.IsFilled OrElse p.IsStroked))
                objects.Add(New PdfPath(path, height, regionOf(PdfPath.BoundsOf(path, height))))
            Next
            ' PdfPig numbers the letters of each text-drawing operation with one TextSequence.
            For Each piece In page.Letters.GroupBy(Function(l) l.TextSequence).Select(Function(g) g.ToList())
                If String.Concat(piece.Select(Function(l) l.Value)).Trim().Length = 0 Then Continue For
                Dim bounds = PdfRectangle.FromPig(piece.Select(Function(l) l.BoundingBox), height)
                objects.Add(New PdfTextData(piece, bounds, regionOf(bounds)))
            Next
            Return objects
        End Function

        ''' <summary>A field for SignAndSave's visible signature, x, y points from the page's top left corner.</summary>
        Public Function AddSignatureField(x As Double, y As Double, width As Double, height As Double) As PdfSignatureField
            Return New PdfSignatureField(Me, New PdfRectangle(x, y, width, height))
        End Function
    End Class

    ''' <summary>A bookmark, or the outline root (the document's bookmark list).</summary>
    Public NotInheritable Class PdfOutlineItem
        Private ReadOnly _owner As PdfDocument
        Private ReadOnly _outline As PS.PdfOutline

        Friend Sub New(owner As PdfDocument, outline As PS.PdfOutline)
            _owner = owner
            _outline = outline
        End Sub

        Private ReadOnly Property Children As PS.PdfOutlineCollection
            Get
                Return If(_outline Is Nothing, _owner.Inner.Outlines, _outline.Outlines)
            End Get
        End Property

        ''' <summary>Adds a bookmark to the zero-based page pageIndex.</summary>
        Public Function AddChild(title As String, pageIndex As Integer) As PdfOutlineItem
            If _outline IsNot Nothing Then Return New PdfOutlineItem(_owner, Children.Add(title, _owner.Pages(pageIndex).Inner, True))
            ' PDFsharp's root /Count counts only the open bookmarks added since the file was read. So
            ' these are added closed (the same for a bookmark with none under it), and the root
            ' counts each bookmark and the open ones under it (their own /Count).
            Dim child = Children.Add(title, _owner.Pages(pageIndex).Inner, False)
            _owner.Inner.Internals.Catalog.Elements.GetDictionary("/Outlines").Elements.SetInteger("/Count", Children.Sum(Function(o) 1 + Math.Max(0, o.Elements.GetInteger("/Count"))))
            Return New PdfOutlineItem(_owner, child)
        End Function

        Public Sub RemoveAllChildren()
            Children.Clear()
            ' PDFsharp writes no empty outline root, so the catalog must not name it.
            If _outline Is Nothing Then _owner.Inner.Internals.Catalog.Elements.Remove("/Outlines")
        End Sub
    End Class

#Region "Canvas"

    ''' <summary>
    ''' Draws on a page in points from its top left corner. Apart from DrawString(x, y, text) and
    ''' DrawXObject it keeps state only: the transformation matrix, brush and pen (SaveState and
    ''' RestoreState keep them on a stack).
    ''' </summary>
    Partial Public NotInheritable Class PdfCanvas
        Private ReadOnly _page As PdfPage
        Private _matrix As PdfMatrix = PdfMatrix.Identity
        Private _brush As New PdfBrush()
        Private _pen As New PdfPen()
        Private ReadOnly _saved As New Stack(Of Tuple(Of PdfMatrix, PdfBrush, PdfPen))()

        Friend Sub New(page As PdfPage)
            _page = page
        End Sub

        ''' <summary>Draws text in 12-point DejaVu Sans, its top left corner x, y points from the page's top left.</summary>
        Public Sub DrawString(x As Double, y As Double, text As String)
            DejaVuFontResolver.Install()
            Using gfx = XGraphics.FromPdfPage(_page.Inner, XGraphicsPdfPageOptions.Append)
                gfx.DrawString(text, New XFont("DejaVu Sans", 12), XBrushes.Black, x, y, XStringFormats.TopLeft)
            End Using
            _page.Owner.MarkChanged()
        End Sub

        ''' <summary>
        ''' Draws the form into the box whose top left corner is x, y, turned angle degrees clockwise
        ''' about that corner; under the page's content when xObject.DrawOnBackground is set.
        ''' </summary>
        Public Sub DrawXObject(xObject As PdfXObject, x As Double, y As Double, width As Double, height As Double, angle As Double)
            Draw(xObject.Form, x, y, width, height, angle, If(xObject.DrawOnBackground, XGraphicsPdfPageOptions.Prepend, XGraphicsPdfPageOptions.Append))
        End Sub

        ''' <summary>Draws image into the box at x, y, turned angle degrees about that corner, over or under the content.</summary>
        Private Sub Draw(image As XImage, x As Double, y As Double, width As Double, height As Double, angle As Double, options As XGraphicsPdfPageOptions)
            Using gfx = XGraphics.FromPdfPage(_page.Inner, options)
                If angle <> 0 Then gfx.RotateAtTransform(angle, New XPoint(x, y))
                gfx.DrawImage(image, x, y, width, height)
            End Using
            _page.Owner.MarkChanged()
        End Sub

        Public Sub SaveState()
            _saved.Push(Tuple.Create(_matrix, _brush, _pen))
            _brush = _brush.Clone()
            _pen = _pen.Clone()
        End Sub

        Public Sub RestoreState()
            If _saved.Count = 0 Then Throw New InvalidOperationException("RestoreState without a matching SaveState.")
            Dim state = _saved.Pop()
            _matrix = state.Item1
            _brush = state.Item2
            _pen = state.Item3
        End Sub

        Public ReadOnly Property TransformationMatrix As PdfMatrix
            Get
                Return _matrix
            End Get
        End Property

        ''' <summary>Applies matrix before the current transformation, as the PDF cm operator does.</summary>
        Public Sub Transform(matrix As PdfMatrix)
            _matrix = matrix.Multiply(_matrix)
        End Sub

        Public Sub TranslateTransform(offsetX As Double, offsetY As Double)
            Transform(New PdfMatrix(1, 0, 0, 1, offsetX, offsetY))
        End Sub

        Public Sub ResetTransform()
            _matrix = PdfMatrix.Identity
        End Sub

        Public ReadOnly Property Brush As PdfBrush
            Get
                Return _brush
            End Get
        End Property

        Public ReadOnly Property Pen As PdfPen
            Get
                Return _pen
            End Get
        End Property

        ' Paths and text settings: nothing is drawn with them, so nothing is kept.
        Public WriteOnly Property CurrentPosition As PdfPoint
            Set(value As PdfPoint)
            End Set
        End Property
        Public Sub AppendLineTo(point As PdfPoint)
        End Sub
        Public Sub AppendCurveTo(firstControl As PdfPoint, secondControl As PdfPoint, [end] As PdfPoint)
        End Sub
        Public Sub AppendRectangle(rectangle As PdfRectangle)
        End Sub
        Public Sub ClosePath()
        End Sub
        Public Sub SetClip(mode As PdfFillMode)
        End Sub
        Public Sub FillPath(mode As PdfFillMode)
        End Sub
        Public Sub FillAndStrokePath(mode As PdfFillMode)
        End Sub
        Public Sub StrokePath()
        End Sub
        Public Sub ResetPath()
        End Sub
        Public WriteOnly Property TextPosition As PdfPoint
            Set(value As PdfPoint)
            End Set
        End Property
        Public WriteOnly Property TextRenderingMode As PdfTextRenderingMode
            Set(value As PdfTextRenderingMode)
            End Set
        End Property
        Public WriteOnly Property Font As PdfFont
            Set(value As PdfFont)
            End Set
        End Property
        Public WriteOnly Property FontSize As Double
            Set(value As Double)
            End Set
        End Property
        Public WriteOnly Property CharacterSpacing As Double
            Set(value As Double)
            End Set
        End Property
        Public WriteOnly Property WordSpacing As Double
            Set(value As Double)
            End Set
        End Property
        Public WriteOnly Property TextHorizontalScaling As Double
            Set(value As Double)
            End Set
        End Property
    End Class

    ''' <summary>Opacity is in percent.</summary>
    Public NotInheritable Class PdfBrush
        Friend Sub New()
        End Sub
        Public Property Color As PdfColor = New PdfRgbColor(0, 0, 0)
        Public Property Opacity As Integer = 100
        Public Property Pattern As PdfPattern

        Friend Function Clone() As PdfBrush
            Return DirectCast(MemberwiseClone(), PdfBrush)
        End Function
    End Class

    Public NotInheritable Class PdfPen
        Friend Sub New()
        End Sub
        Public Property Color As PdfColor = New PdfRgbColor(0, 0, 0)
        Public Property Opacity As Integer = 100
        Public Property Pattern As PdfPattern
        Public Property DashPattern As PdfDashPattern
        Public Property EndCap As PdfLineCap
        Public Property LineJoin As PdfLineJoin
        Public Property MiterLimit As Double = 10
        Public Property Width As Double = 1

        Friend Function Clone() As PdfPen
            Return DirectCast(MemberwiseClone(), PdfPen)
        End Function
    End Class

    Public MustInherit Class PdfColor
        ''' <summary>Nothing for no colour or a pattern.</summary>
        Friend Shared Function FromPig(color As Pig.Graphics.Colors.IColor) As PdfColor
            If color Is Nothing OrElse TypeOf color Is Pig.Graphics.Colors.PatternColor Then Return Nothing
            Dim rgb = color.ToRGBValues()
            Return New PdfRgbColor(CInt(Math.Round(rgb.Item1 * 255)), CInt(Math.Round(rgb.Item2 * 255)), CInt(Math.Round(rgb.Item3 * 255)))
        End Function
    End Class

    Partial Public NotInheritable Class PdfRgbColor
        Inherits PdfColor
        Private ReadOnly _red, _green, _blue As Integer
        Public Sub New(red As Integer, green As Integer, blue As Integer)
            _red = red
            _green = green
            _blue = blue
        End Sub
    End Class

    Public NotInheritable Class PdfPattern
        Friend Sub New()
        End Sub
    End Class

    Public NotInheritable Class PdfDashPattern
        Friend Sub New()
        End Sub
    End Class

    Public Enum PdfLineCap
        ButtEnd
        Round
        ProjectingSquare
    End Enum

    Public Enum PdfLineJoin
        Miter
        Round
        Bevel
    End Enum

    Public Enum PdfFillMode
        Winding
        Alternate
    End Enum

    Public Enum PdfTextRenderingMode
        Fill
        Stroke
        FillAndStroke
    End Enum

    ''' <summary>The PDF matrix [M11 M12 M21 M22 OffsetX OffsetY]: a point [x y 1] becomes [x y 1] times the matrix.</summary>
    Public NotInheritable Class PdfMatrix
        Friend Shared ReadOnly Identity As New PdfMatrix(1, 0, 0, 1, 0, 0)
        Private ReadOnly _m11, _m12, _m21, _m22, _offsetX, _offsetY As Double

        Friend Sub New(m11 As Double, m12 As Double, m21 As Double, m22 As Double, offsetX As Double, offsetY As Double)
            _m11 = m11
            _m12 = m12
            _m21 = m21
            _m22 = m22
            _offsetX = offsetX
            _offsetY = offsetY
        End Sub

        ''' <summary>This matrix followed by other.</summary>
        Friend Function Multiply(other As PdfMatrix) As PdfMatrix
            Return New PdfMatrix(_m11 * other._m11 + _m12 * other._m21, _m11 * other._m12 + _m12 * other._m22,
                                 _m21 * other._m11 + _m22 * other._m21, _m21 * other._m12 + _m22 * other._m22,
                                 _offsetX * other._m11 + _offsetY * other._m21 + other._offsetX,
                                 _offsetX * other._m12 + _offsetY * other._m22 + other._offsetY)
        End Function
    End Class

    Public NotInheritable Class PdfFont
        Friend Sub New()
        End Sub
    End Class

#End Region

#Region "Page objects"

    ''' <summary>Accepted; form XObjects and marked content always come flattened.</summary>
    Public NotInheritable Class PdfObjectExtractionOptions
        Public Property FlattenMarkedContent As Boolean
        Public Property FlattenXObjects As Boolean
    End Class

    Public Enum PdfPageObjectType
        Text
        Image
        Path
    End Enum

    Public Enum PdfDrawMode
        Fill
        Stroke
        FillAndStroke
    End Enum

    Public MustInherit Class PdfPageObject
        Friend Sub New(type As PdfPageObjectType, clipRegion As PdfClipRegion)
            Me.Type = type
            Me.ClipRegion = clipRegion
        End Sub
        Public ReadOnly Property Type As PdfPageObjectType
        ''' <summary>Never Nothing: without clipping paths it is empty.</summary>
        Public ReadOnly Property ClipRegion As PdfClipRegion
    End Class

    Public NotInheritable Class PdfClipRegion
        Friend Shared ReadOnly Empty As New PdfClipRegion(New List(Of PdfPath)())
        Friend Sub New(paths As IList(Of PdfPath))
            IntersectedPaths = New ReadOnlyCollection(Of PdfPath)(paths)
        End Sub
        Public ReadOnly Property IntersectedPaths As IList(Of PdfPath)
    End Class

    ''' <summary>Opacity is in percent; PdfPig gives none, so it is always 100.</summary>
    Public NotInheritable Class PdfBrushInfo
        Friend Sub New(color As PdfColor)
            Me.Color = color
        End Sub
        Public ReadOnly Property Color As PdfColor
        Public ReadOnly Property Opacity As Integer = 100
        Public ReadOnly Property Pattern As PdfPattern
    End Class

    Public NotInheritable Class PdfPenInfo
        Friend Sub New(color As PdfColor, endCap As PdfLineCap, lineJoin As PdfLineJoin, width As Double)
            Me.Color = color
            Me.EndCap = endCap
            Me.LineJoin = lineJoin
            Me.Width = width
        End Sub
        Public ReadOnly Property Color As PdfColor
        Public ReadOnly Property Opacity As Integer = 100
        Public ReadOnly Property Pattern As PdfPattern
        Public ReadOnly Property DashPattern As PdfDashPattern
        Public ReadOnly Property EndCap As PdfLineCap
        Public ReadOnly Property LineJoin As PdfLineJoin
        Public ReadOnly Property MiterLimit As Double = 10
        Public ReadOnly Property Width As Double
    End Class

    ''' <summary>
    ''' A painted or clipping path, in points from the page's top left corner. PdfPig gives its
    ''' segments in page space already, so its matrix is the identity.
    ''' </summary>
    Public NotInheritable Class PdfPath
        Inherits PdfPageObject

        Friend Sub New(path As Pig.Graphics.PdfPath, pageHeight As Double, clipRegion As PdfClipRegion)
            MyBase.New(PdfPageObjectType.Path, clipRegion)
            Bounds = BoundsOf(path, pageHeight)
            Subpaths = path.Select(Function(s) New PdfSubpath(ToSegments(s, pageHeight))).ToList().AsReadOnly()
            PaintMode = If(path.IsFilled AndAlso path.IsStroked, PdfDrawMode.FillAndStroke, If(path.IsStroked, PdfDrawMode.Stroke, PdfDrawMode.Fill))
            Dim rule = If(path.FillingRule = Pig.Core.FillingRule.EvenOdd, PdfFillMode.Alternate, PdfFillMode.Winding)
            If path.IsFilled Then FillMode = rule
            If path.IsClipping Then ClipMode = rule
            Brush = New PdfBrushInfo(PdfColor.FromPig(path.FillColor))
            Pen = New PdfPenInfo(PdfColor.FromPig(path.StrokeColor), CType(path.LineCapStyle, PdfLineCap), CType(path.LineJoinStyle, PdfLineJoin), path.LineWidth)
        End Sub

        Public ReadOnly Property TransformationMatrix As PdfMatrix = PdfMatrix.Identity
        Public ReadOnly Property PaintMode As PdfDrawMode
        Public ReadOnly Property Brush As PdfBrushInfo
        Public ReadOnly Property Pen As PdfPenInfo
        Public ReadOnly Property Subpaths As IList(Of PdfSubpath)
        ''' <summary>Set for clipping paths only.</summary>
        Public ReadOnly Property ClipMode As PdfFillMode?
        ''' <summary>Set for filled paths only.</summary>
        Public ReadOnly Property FillMode As PdfFillMode?
        ''' <summary>Nothing for a path without segments.</summary>
        Friend ReadOnly Property Bounds As PdfRectangle?

        Friend Shared Function BoundsOf(path As Pig.Graphics.PdfPath, pageHeight As Double) As PdfRectangle?
            Dim box = path.GetBoundingRectangle()
            If Not box.HasValue Then Return Nothing
            Return PdfRectangle.FromPig({box.Value}, pageHeight)
        End Function

        ''' <summary>
        ''' An upright rectangle drawn with "re" becomes one rectangle segment; otherwise a lone move
        ''' becomes a point segment, and quadratic curves become the equal cubic ones.
        ''' </summary>
        Private Shared Function ToSegments(subpath As Pig.Core.PdfSubpath, pageHeight As Double) As IList(Of PdfPathSegment)
            Dim segments As New List(Of PdfPathSegment)
            Dim p = Function(point As Pig.Core.PdfPoint) PdfPoint.FromPig(point, pageHeight)
            Dim drawn = subpath.GetDrawnRectangle()
            If drawn.HasValue AndAlso drawn.Value.TopLeft.X = drawn.Value.BottomLeft.X AndAlso drawn.Value.TopLeft.Y = drawn.Value.TopRight.Y Then
                segments.Add(New PdfRectangleSegment(PdfRectangle.FromPig({drawn.Value}, pageHeight)))
                Return segments.AsReadOnly()
            End If
            For Each instruction In subpath.Commands
                Dim move = TryCast(instruction, Pig.Core.PdfSubpath.Move)
                Dim line = TryCast(instruction, Pig.Core.PdfSubpath.Line)
                Dim cubic = TryCast(instruction, Pig.Core.PdfSubpath.CubicBezierCurve)
                Dim quadratic = TryCast(instruction, Pig.Core.PdfSubpath.QuadraticBezierCurve)
                If move IsNot Nothing AndAlso subpath.Commands.Count = 1 Then
                    segments.Add(New PdfPointSegment(p(move.Location)))
                ElseIf line IsNot Nothing Then
                    segments.Add(New PdfLineSegment(p(line.From), p(line.To)))
                ElseIf cubic IsNot Nothing Then
                    segments.Add(New PdfBezierSegment(p(cubic.StartPoint), p(cubic.FirstControlPoint), p(cubic.SecondControlPoint), p(cubic.EndPoint)))
                ElseIf quadratic IsNot Nothing Then
                    Dim s = p(quadratic.StartPoint), c = p(quadratic.ControlPoint), e = p(quadratic.EndPoint)
                    Dim towards = Function(a As PdfPoint) New PdfPoint With {.X = a.X + 2 / 3 * (c.X - a.X), .Y = a.Y + 2 / 3 * (c.Y - a.Y)}
                    segments.Add(New PdfBezierSegment(s, towards(s), towards(e), e))
                ElseIf TypeOf instruction Is Pig.Core.PdfSubpath.Close Then
                    segments.Add(New PdfCloseSegment())
                End If
            Next
            Return segments.AsReadOnly()
        End Function
    End Class

    ''' <summary>
    ''' The text that one text-drawing operation drew, in points from the page's top left corner with
    ''' y growing downward. Bounds is the upright box around its glyphs as drawn (descenders and side
    ''' bearings included); Position is the top left corner of Bounds (not the baseline start), and
    ''' its matrix is the identity.
    ''' </summary>
    Partial Public NotInheritable Class PdfTextData
        Inherits PdfPageObject
        Private ReadOnly _text As String

        Friend Sub New(letters As IList(Of Pig.Content.Letter), bounds As PdfRectangle, clipRegion As PdfClipRegion)
            MyBase.New(PdfPageObjectType.Text, clipRegion)
            _text = String.Concat(letters.Select(Function(l) l.Value))
            Me.Bounds = bounds
            Position = New PdfPoint With {.X = bounds.X, .Y = bounds.Y}
            Dim letter = letters(0)
            FontSize = letter.PointSize
            Dim mode = CInt(letter.RenderingMode) Mod 4
            RenderingMode = If(mode = 1, PdfTextRenderingMode.Stroke, If(mode = 2, PdfTextRenderingMode.FillAndStroke, PdfTextRenderingMode.Fill))
            Brush = New PdfBrushInfo(PdfColor.FromPig(letter.FillColor))
            Pen = New PdfPenInfo(PdfColor.FromPig(letter.StrokeColor), PdfLineCap.ButtEnd, PdfLineJoin.Miter, 1)
        End Sub

        Public ReadOnly Property Bounds As PdfRectangle
        Public ReadOnly Property Position As PdfPoint
        Public ReadOnly Property RenderingMode As PdfTextRenderingMode
        Public ReadOnly Property Brush As PdfBrushInfo
        Public ReadOnly Property Pen As PdfPenInfo
        ''' <summary>Always Nothing: the stand-in has no font objects.</summary>
        Public ReadOnly Property Font As PdfFont
        Public ReadOnly Property FontSize As Double
        Public ReadOnly Property CharacterSpacing As Double
        Public ReadOnly Property WordSpacing As Double
        Public ReadOnly Property HorizontalScaling As Double = 100
        Public ReadOnly Property TransformationMatrix As PdfMatrix = PdfMatrix.Identity

        Public Function GetText() As String
            Return _text
        End Function
    End Class

    Public NotInheritable Class PdfSubpath
        Friend Sub New(segments As IList(Of PdfPathSegment))
            Me.Segments = segments
        End Sub
        Public ReadOnly Property Segments As IList(Of PdfPathSegment)
    End Class

    Public Enum PdfPathSegmentType
        Point
        Line
        Bezier
        Rectangle
        CloseSubpath
    End Enum

    Public MustInherit Class PdfPathSegment
        Friend Sub New(type As PdfPathSegmentType)
            Me.Type = type
        End Sub
        Public ReadOnly Property Type As PdfPathSegmentType
    End Class

    Public NotInheritable Class PdfPointSegment
        Inherits PdfPathSegment
        Friend Sub New(value As PdfPoint)
            MyBase.New(PdfPathSegmentType.Point)
            Me.Value = value
        End Sub
        Public ReadOnly Property Value As PdfPoint
    End Class

    Public NotInheritable Class PdfLineSegment
        Inherits PdfPathSegment
        Friend Sub New(start As PdfPoint, [end] As PdfPoint)
            MyBase.New(PdfPathSegmentType.Line)
            Me.Start = start
            Me.End = [end]
        End Sub
        Public ReadOnly Property Start As PdfPoint
        Public ReadOnly Property [End] As PdfPoint
    End Class

    Public NotInheritable Class PdfBezierSegment
        Inherits PdfPathSegment
        Friend Sub New(start As PdfPoint, firstControl As PdfPoint, secondControl As PdfPoint, [end] As PdfPoint)
            MyBase.New(PdfPathSegmentType.Bezier)
            Me.Start = start
            Me.FirstControl = firstControl
            Me.SecondControl = secondControl
            Me.End = [end]
        End Sub
        Public ReadOnly Property Start As PdfPoint
        Public ReadOnly Property FirstControl As PdfPoint
        Public ReadOnly Property SecondControl As PdfPoint
        Public ReadOnly Property [End] As PdfPoint
    End Class

    Public NotInheritable Class PdfRectangleSegment
        Inherits PdfPathSegment
        Friend Sub New(bounds As PdfRectangle)
            MyBase.New(PdfPathSegmentType.Rectangle)
            Me.Bounds = bounds
        End Sub
        Public ReadOnly Property Bounds As PdfRectangle
    End Class

    ''' <summary>Closes the subpath; callers tell it by its Type.</summary>
    Friend NotInheritable Class PdfCloseSegment
        Inherits PdfPathSegment
        Friend Sub New()
            MyBase.New(PdfPathSegmentType.CloseSubpath)
        End Sub
    End Class

#End Region

#Region "Encryption, watermarks and signatures"

    Public NotInheritable Class PdfPublicKeyDecryptionHandler
        Public Sub New(keyStore As String, password As String)
        End Sub

        ''' <summary>The handler to open path with when it needs no certificate.</summary>
        Friend Shared Function Check(path As String) As PdfStandardDecryptionHandler
            Dim dictionary = PdfDocument.EncryptDictionary(File.ReadAllBytes(path))
            If dictionary IsNot Nothing AndAlso Not Regex.IsMatch(dictionary, "/Filter\s*/Standard\b") Then
                Throw New NotSupportedException("The file is encrypted for a certificate, which the stand-in cannot decrypt: " & path)
            End If
            Return New PdfStandardDecryptionHandler("")
        End Function
    End Class

    ''' <summary>Password encryption for PdfSaveOptions; UserPermissions.Flags is written as the /P entry.</summary>
    Public NotInheritable Class PdfStandardEncryptionHandler
        Private ReadOnly _ownerPassword, _userPassword As String
        Public Sub New(ownerPassword As String, userPassword As String)
            _ownerPassword = If(ownerPassword, "")
            _userPassword = If(userPassword, "")
        End Sub
        Public Property Algorithm As PdfEncryptionAlgorithm = PdfEncryptionAlgorithm.Aes256Bit
        Public ReadOnly Property UserPermissions As New PdfPermissions(PdfPermissionFlags.Everything, False)

        ''' <summary>Has doc encrypted when it is saved.</summary>
        Friend Sub Apply(doc As PS.PdfDocument)
            Dim security = doc.SecurityHandler
            security.OwnerPassword = _ownerPassword
            security.UserPassword = _userPassword
            Select Case Algorithm
                Case PdfEncryptionAlgorithm.Standard40Bit
                    security.SetEncryptionToV1()
                Case PdfEncryptionAlgorithm.Standard128Bit
                    security.SetEncryptionToV2With128Bits()
                Case PdfEncryptionAlgorithm.Aes128Bit
                    security.SetEncryptionToV4UsingAES(True)
                Case Else
                    security.SetEncryptionToV5(True)
            End Select
            security.Elements.SetInteger("/P", CInt(UserPermissions.Flags))
        End Sub
    End Class

    ''' <summary>A page of some document as a form, made by PdfDocument.CreateXObject.</summary>
    Public NotInheritable Class PdfXObject
        Friend Sub New(form As XPdfForm)
            Me.Form = form
        End Sub
        Friend ReadOnly Property Form As XPdfForm
        Public Property DrawOnBackground As Boolean
    End Class

    Public Enum PdfDigestAlgorithm
        Sha256
    End Enum

    Public Enum PdfSignatureFormat
        Pkcs7Detached
    End Enum

    ''' <summary>Where a visible signature goes: a page and a box from its top left corner.</summary>
    Public NotInheritable Class PdfSignatureField
        Friend Sub New(page As PdfPage, bounds As PdfRectangle)
            Me.Page = page
            Me.Bounds = bounds
        End Sub
        Friend ReadOnly Property Page As PdfPage
        Friend ReadOnly Property Bounds As PdfRectangle
    End Class

    ''' <summary>The lines a visible signature shows.</summary>
    Public NotInheritable Class PdfSignatureAppearanceOptions
        Friend Sub New()
        End Sub
        Public Property IncludeName As Boolean
        Public Property IncludeReason As Boolean
        Public Property IncludeDate As Boolean
    End Class

    ''' <summary>Signing with the key and certificate of a PKCS#12 (.pfx) file; Field Nothing signs invisibly.</summary>
    Public NotInheritable Class PdfSigningOptions
        Public Sub New(certificatePath As String, password As String)
            Me.CertificatePath = certificatePath
            Me.Password = If(password, "")
        End Sub
        Friend ReadOnly Property CertificatePath As String
        Friend ReadOnly Property Password As String
        Public Property DigestAlgorithm As PdfDigestAlgorithm
        Public Property Format As PdfSignatureFormat
        Public Property Reason As String
        Public Property Location As String
        Public Property ContactInfo As String
        Public Property Field As PdfSignatureField
        Public ReadOnly Property Appearance As New PdfSignatureAppearanceOptions()
    End Class

    ''' <summary>The certificate cannot be read: wrong password, or not a PKCS#12 file with a private key.</summary>
    Public Class DigitalSignatureException
        Inherits Exception
        Public Sub New(message As String, Optional inner As Exception = Nothing)
            MyBase.New(message, inner)
        End Sub
    End Class

    ''' <summary>Signs with BouncyCastle: a detached CMS SignedData with SHA-256 and the certificate chain.</summary>
    Friend NotInheritable Class PfxSigner
        Implements IDigitalSigner

        Private ReadOnly _key As AsymmetricKeyParameter
        Private ReadOnly _chain As IList(Of X509Certificate)
        Private ReadOnly _size As Integer

        Friend Sub New(path As String, password As String)
            If Not File.Exists(path) Then Throw New FileNotFoundException("The certificate file was not found: " & path, path)
            Dim store = New Pkcs12StoreBuilder().Build()
            Try
                Using stream = File.OpenRead(path)
                    store.Load(stream, password.ToCharArray())
                End Using
            Catch ex As Exception
                Throw New DigitalSignatureException("Cannot read the certificate " & path & " (wrong password or not a PKCS#12 file): " & ex.Message, ex)
            End Try
            Dim keyAlias = store.Aliases.FirstOrDefault(Function(a) store.IsKeyEntry(a))
            If keyAlias Is Nothing Then Throw New DigitalSignatureException("The certificate file " & path & " holds no private key.")
            _key = store.GetKey(keyAlias).Key
            _chain = store.GetCertificateChain(keyAlias).Select(Function(e) e.Certificate).ToList()
            Dim names = _chain(0).SubjectDN.GetValueList(X509Name.CN)
            CertificateName = If(names.Count > 0, names(0), _chain(0).SubjectDN.ToString())
            ' Room for the signature: one made now, with some to spare.
            _size = Sign(New Byte() {}).Length + 256
        End Sub

        ''' <summary>Called just before the written bytes are read for signing.</summary>
        Friend Property BeforeSigning As Action

        Public ReadOnly Property CertificateName As String Implements IDigitalSigner.CertificateName

        Public Function GetSignatureSizeAsync() As Task(Of Integer) Implements IDigitalSigner.GetSignatureSizeAsync
            Return Task.FromResult(_size)
        End Function

        Public Function GetSignatureAsync(stream As Stream) As Task(Of Byte()) Implements IDigitalSigner.GetSignatureAsync
            If BeforeSigning IsNot Nothing Then BeforeSigning.Invoke()
            ' PDFsharp hands the stream over at its end. It cannot seek, but takes a new Position.
            stream.Position = 0
            Dim buffer(81919) As Byte, count As Integer
            Using data As New MemoryStream()
                Do
                    count = stream.Read(buffer, 0, buffer.Length)
                    data.Write(buffer, 0, count)
                Loop While count > 0
                Return Task.FromResult(Sign(data.ToArray()))
            End Using
        End Function

        Private Function Sign(data As Byte()) As Byte()
            Dim generator As New CmsSignedDataGenerator()
            generator.AddSigner(_key, _chain(0), CmsSignedGenerator.DigestSha256)
            generator.AddCertificates(CollectionUtilities.CreateStore(_chain))
            Return generator.Generate(New CmsProcessableByteArray(data), False).GetEncoded()
        End Function
    End Class

    ''' <summary>Draws a visible signature: the signer's name, the reason and the date, as the options include them.</summary>
    Friend NotInheritable Class SignatureAppearance
        Implements IAnnotationAppearanceHandler

        Private ReadOnly _lines As New List(Of String)

        Friend Sub New(options As PdfSigningOptions, signerName As String)
            If options.Field Is Nothing Then Return
            If options.Appearance.IncludeName Then _lines.Add("Digitally signed by " & signerName)
            If options.Appearance.IncludeReason AndAlso Not String.IsNullOrEmpty(options.Reason) Then _lines.Add("Reason: " & options.Reason)
            If options.Appearance.IncludeDate Then _lines.Add("Date: " & Date.Now.ToString("yyyy.MM.dd HH:mm:ss zzz"))
        End Sub

        ''' <summary>rect is the field's on the page; gfx draws in the field, from its top left corner.</summary>
        Public Sub DrawAppearance(gfx As XGraphics, rect As XRect) Implements IAnnotationAppearanceHandler.DrawAppearance
            If _lines.Count = 0 OrElse rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            DejaVuFontResolver.Install()
            Dim size = Math.Min(10, rect.Height / _lines.Count / 1.2)
            Dim font As New XFont("DejaVu Sans", size)
            For i As Integer = 0 To _lines.Count - 1
                gfx.DrawString(_lines(i), font, XBrushes.Black, 2, i * size * 1.2, XStringFormats.TopLeft)
            Next
        End Sub
    End Class

#End Region

    ''' <summary>Serves the DejaVu fonts of /usr/share/fonts/truetype/dejavu to PDFsharp.</summary>
    Friend NotInheritable Class DejaVuFontResolver
        Implements IFontResolver

        Private Const Folder As String = "/usr/share/fonts/truetype/dejavu/"
        Private Shared ReadOnly Lock As New Object()

        ''' <summary>Sets the resolver once, unless one is set already or the fonts are missing.</summary>
        Friend Shared Sub Install()
            SyncLock Lock
                If GlobalFontSettings.FontResolver Is Nothing AndAlso Directory.Exists(Folder) Then
                    GlobalFontSettings.FontResolver = New DejaVuFontResolver()
                End If
            End SyncLock
        End Sub

        Public Function ResolveTypeface(familyName As String, isBold As Boolean, isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Dim family = familyName.ToLowerInvariant()
            Dim face = If(family.Contains("mono") OrElse family.Contains("courier"), "DejaVuSansMono",
                       If(family.Contains("serif") OrElse family.Contains("times"), "DejaVuSerif", "DejaVuSans"))
            Dim style = If(isBold, "Bold", "") & If(isItalic, If(face = "DejaVuSerif", "Italic", "Oblique"), "")
            Return New FontResolverInfo(If(style = "", face, face & "-" & style))
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            Return File.ReadAllBytes(Folder & faceName & ".ttf")
        End Function
    End Class

End Namespace
