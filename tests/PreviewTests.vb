Imports System.Windows.Forms

''' <summary>
''' The preview window and its dialogs, driven in-process as a user drives them: each window the
''' program shows is handed once to the test's answer, which clicks what a user clicks.
''' </summary>
Public Class PreviewTests
    Inherits ProgramTest

    ''' <summary>Runs run while a timer gives each newly shown window to answer; after a minute it closes them all.</summary>
    Private Shared Function Driven(answer As Action(Of Form), run As Func(Of Integer)) As Integer
        ' The timer sees a window on every tick while it stays visible. This set makes sure each
        ' window is answered only once.
        Dim handled As New HashSet(Of Form)
        Dim ticks = 0
        ' Ticks come every 250 ms, so 240 ticks is one minute. After that every visible window is
        ' closed, letting run return and the asserts report the failure.
        Using timer As New Timer With {.Interval = 250}
            AddHandler timer.Tick,
                Sub()
                    ticks += 1
                    ' Forms that are hidden but still open stay in OpenForms, so only visible ones
                    ' count.
                    Dim open = Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible).ToList()
                    If ticks > 240 Then open.ForEach(Sub(x) x.Close())
                    ' The last visible form is taken as the newest one, the modal on top. Answer
                    ' is queued with BeginInvoke so this tick returns before a click opens another
                    ' modal loop.
                    If open.Count > 0 AndAlso handled.Add(open.Last()) Then open.Last().BeginInvoke(answer, open.Last())
                End Sub
            timer.Start()
            ' The WinForms timer ticks through the message loop that the program's own dialogs
            ' run. So answers arrive while run is blocked inside them.
            Return run()
        End Using
    End Function

    ''' <summary>
    ''' The name is looked up first as a Button anywhere on the form, and otherwise as an item key
    ''' on the ToolStrip1 toolbar. If neither exists, the cast or lookup throws.
    ''' </summary>
    Private Shared Sub Click(form As Form, button As String)
        Dim found = form.Controls.Find(button, True)
        If found.Length > 0 Then
            DirectCast(found(0), Button).PerformClick()
        Else
            DirectCast(form.Controls.Find("ToolStrip1", True)(0), ToolStrip).Items(button).PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' The page number is 1-based, as GetPage takes it.
    ''' </summary>
    Private Shared Function Rotation(file As String, page As Integer) As Integer
        Using doc = UglyToad.PdfPig.PdfDocument.Open(file)
            Return doc.GetPage(page).Rotation.Value
        End Using
    End Function

    <Fact>
    Public Sub RotatePages_FromThePreview_ReloadsIt_AndSaveWritesTheOriginal()
        Dim a = MakePdf("a.pdf", "one", "two")
        Dim working As New List(Of String)
        ' The sequence is: preview, Rotate; in the dialog, 180 for page 2 only, OK; the preview
        ' reloads, Close; the remaining prompt, Save. The working copy is recorded at each
        ' preview.
        Dim result = Driven(Sub(f)
                                If TypeOf f Is CoolPrintPreviewDialog Then
                                    working.Add(DesktopModule.activefile)
                                    Click(f, If(working.Count = 1, "btnRotate", "btnClose"))
                                ElseIf TypeOf f Is RotatePages Then
                                    DirectCast(f.Controls.Find("rdo180", True)(0), RadioButton).Checked = True
                                    f.Controls.Find("txtRotateStart", True)(0).Text = "2"
                                    f.Controls.Find("txtRotateEnd", True)(0).Text = "2"
                                    Click(f, "btnOK")
                                Else
                                    Click(f, "btnSave")
                                End If
                            End Sub, Function() DesktopModule.Main({"PREVIEWPDF", a}))
        Assert.Equal(0, result)
        ' Two different working copies show that the reload made a new one. Saving writes the
        ' rotation to the original, and both copies are gone afterwards.
        Assert.Equal(2, working.Distinct().Count())
        Assert.Equal({0, 180}, {Rotation(a, 1), Rotation(a, 2)})
        Assert.False(working.Any(AddressOf File.Exists), "working copies are removed")
    End Sub

    <Fact>
    Public Sub RotatePage_RunsTheVerbOnTheWorkingCopy_BackToPreview_ThenDontSave()
        Dim a = MakePdf("a.pdf", "one", "two")
        Dim previews = 0
        Dim saves = 0
        Dim working As String = Nothing
        Dim shown = -1
        ' The sequence is: preview 1, Rotate Page; preview 2 shows the rotated working copy,
        ' Close; save prompt, Back; preview 3, Close; save prompt, Don't Save. That gives 3
        ' previews and 2 prompts.
        Dim result = Driven(Sub(f)
                                If TypeOf f Is CoolPrintPreviewDialog Then
                                    previews += 1
                                    If previews = 2 Then
                                        working = DesktopModule.activefile
                                        shown = Rotation(working, 1)
                                    End If
                                    Click(f, If(previews = 1, "btnRotatePage", "btnClose"))
                                Else
                                    saves += 1
                                    Click(f, If(saves = 1, "btnBack", "btnDontSave"))
                                End If
                            End Sub, Function() DesktopModule.Main({"PREVIEWPDF", a}))
        Assert.Equal({0, 3, 2}, {result, previews, saves})
        ' The working copy showed page 1 at 90 degrees while the original still reads 0.
        Assert.Equal({90, 0}, {shown, Rotation(a, 1)})
        Assert.False(File.Exists(working), "Don't Save removes the working copy")
    End Sub

    <Fact>
    Public Sub EncryptedPdf_AWrongPasswordAsksAgain_TheRightOneOpens_CancelEnds()
        Dim a = MakePdf("a.pdf", "secret page")
        ' The copy opens with "owner" or "user".
        Assert.Equal(0, Run("EnCrYpT", a, Out("e.pdf"), "fffffff8", "128aes", "owner", "user"))
        Dim typed As New List(Of String)
        Dim printable As Boolean? = Nothing
        Dim answer = Sub(f As Form)
                         If TypeOf f Is EnterPDFPassword Then
                             ' The first prompt gets "wrong" and every later one gets "user".
                             typed.Add(If(typed.Count = 0, "wrong", "user"))
                             f.Controls.Find("txtPassword", True)(0).Text = typed.Last()
                             ' The count passes 2 only at a third prompt, and that prompt is
                             ' answered with Cancel.
                             Click(f, If(typed.Count > 2, "Cancel_Button", "OK_Button"))
                         Else
                             ' Records whether the preview's print button is enabled, then closes
                             ' the preview.
                             printable = DirectCast(f.Controls.Find("ToolStrip1", True)(0), ToolStrip).Items("btnPrint").Enabled
                             Click(f, "btnClose")
                         End If
                     End Sub
        Assert.Equal(0, Driven(answer, Function() DesktopModule.Main({"PREVIEWPDF", Out("e.pdf")})))
        ' Exactly two prompts in the first run show that a wrong password asks again and the right
        ' one opens the preview.
        Assert.Equal({"wrong", "user"}, typed)
        ' The accepted password is still in the shared field after Main returns.
        Assert.Equal("user", DesktopModule._password)
        Assert.False(printable, "the document forbids printing")
        ' Asked a third time, the prompt is cancelled: no preview opens.
        printable = Nothing
        ' typed already holds two entries, so the next prompt is the third and picks Cancel. Main
        ' still exits 0 and printable stays Nothing.
        Assert.Equal(0, Driven(answer, Function() DesktopModule.Main({"PREVIEWPDF", Out("e.pdf")})))
        Assert.Null(printable)
    End Sub

    <Fact>
    Public Sub NoVerb_APdfOpensThePreview_AMissingFileIsRefused()
        Dim a = MakePdf("a.pdf", "one")
        Dim titles As New List(Of String)
        Dim answer = Sub(f As Form)
                         ' Each window's title is recorded and the window is closed, so Main
                         ' returns.
                         titles.Add(f.Text)
                         f.Close()
                     End Sub
        Assert.Equal(0, Driven(answer, Function() DesktopModule.Main({a})))
        ' Exactly one window opens, and its title begins with the file's name.
        Assert.StartsWith("a.pdf", titles.Single())
        ' This Main call runs in-process, so its console text is caught by swapping Console.Out.
        ' The Finally block restores the real writer even if the assert fails.
        Dim console0 = Console.Out
        Dim output As New StringWriter()
        Console.SetOut(output)
        Try
            Assert.Equal(5, Driven(answer, Function() DesktopModule.Main({Out("missing.pdf")})))
        Finally
            Console.SetOut(console0)
        End Try
        Assert.Contains("File does not exist", output.ToString())
    End Sub

    <Fact>
    Public Sub PageDialogs_AreSetUpWhenShown_AppendOrExtract2RestoresASavedDelete_WhateverTheRange()
        Dim key = "HKEY_CURRENT_USER\Software\BriviRex\Win2PDF"
        ' A saved choice of delete is stored in the registry value that the dialog reads on
        ' showing. The Finally block removes it, and the False argument means a missing value is
        ' not an error.
        Microsoft.Win32.Registry.SetValue(key, "DesktopOperation", CInt(AppendOrExtract2.PDFOperationTypes.PDFdelete))
        Try
            ' Shown as the preview shows them; no window is activated here.
            Dim shown As String() = Nothing
            ' With a range of 1 to 1 of 5 pages, the delete option must still come back checked.
            Using dlg As New AppendOrExtract2 With {.NumPages = 5, .PagesFrom = 1, .PagesTo = 1}
                Drive(Sub() dlg.ShowDialog(), Function()
                                                  shown = {DirectCast(dlg.Controls.Find("rdoDelete", True)(0), RadioButton).Checked.ToString()}
                                                  ' The close is queued so the step returns True
                                                  ' before ShowDialog ends.
                                                  dlg.BeginInvoke(New Action(AddressOf dlg.Close))
                                                  Return True
                                              End Function)
            End Using
            Assert.Equal({"True"}, shown)
            ' Caption, start, end and the "of N pages" label are filled from these properties when
            ' the dialog is shown.
            Using dlg As New ExtractDeletePages With {.Caption = "Delete Pages", .NumPages = 5, .PagesFrom = 2, .PagesTo = 4}
                Drive(Sub() dlg.ShowDialog(), Function()
                                                  shown = {dlg.Text, dlg.Controls.Find("txtExtractStart", True)(0).Text, dlg.Controls.Find("txtExtractEnd", True)(0).Text, dlg.Controls.Find("lblNumExtractPages", True)(0).Text}
                                                  dlg.BeginInvoke(New Action(AddressOf dlg.Close))
                                                  Return True
                                              End Function)
            End Using
            Assert.Equal({"Delete Pages", "2", "4", "of 5 pages"}, shown)

            ' A bad range is refused with a message; the dialog, activated again when it closes (as
            ' Windows does; Xvfb without a window manager activates nothing), keeps what was typed.
            Using dlg As New AppendOrExtract2 With {.NumPages = 5, .PagesFrom = 1, .PagesTo = 5}
                ' The steps are: type the reversed range 4 to 2 and click OK; answer the message
                ' box; then, once it has gone, activate the dialog and read the fields.
                Drive(Sub() dlg.ShowDialog(),
                      Function()
                          Find(Of TextBox)(dlg, "txtExtractStart").Text = "4"
                          Find(Of TextBox)(dlg, "txtExtractEnd").Text = "2"
                          Return ProgramTest.Click(Find(Of Button)(dlg, "OK_Button"))
                      End Function,
                      Function() Answer("Win2PDF Desktop", "OK"),
                      Function()
                          ' This returns False while the message box is still open, so Drive runs
                          ' the step again on the next tick.
                          If OpenForm("Win2PDF Desktop") IsNot Nothing Then Return False
                          ' OnActivated is protected on Form, so it is reached through reflection.
                          GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dlg, {EventArgs.Empty})
                          shown = {Find(Of TextBox)(dlg, "txtExtractStart").Text, Find(Of TextBox)(dlg, "txtExtractEnd").Text}
                          dlg.BeginInvoke(New Action(AddressOf dlg.Close))
                          Return True
                      End Function)
            End Using
            ' The reversed range that was typed survives, and is not reset to the saved 1 to 5.
            Assert.Equal({"4", "2"}, shown)
        Finally
            Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\BriviRex\Win2PDF", True).DeleteValue("DesktopOperation", False)
        End Try
    End Sub
End Class
