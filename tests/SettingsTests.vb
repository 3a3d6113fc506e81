Imports System.Windows.Forms
Imports Microsoft.Win32

''' <summary>
''' Settings export and import, the auto-naming helpers of AutoNameConfig, and licence removal.
''' The registry is the one under the shared HOME (~/.mono/registry), so each test works in keys
''' of its own and removes them.
''' </summary>
Public Class SettingsTests
    Inherits ProgramTest

    ''' <summary>
    ''' Tests that round-trip settings through export and import, check the name helpers of
    ''' AutoNameConfig, and drive its dialogs through Drive, Find and Click. Every test works under
    ''' its own section, made from a fresh GUID in this field, with keyPath as the matching registry
    ''' key. Each test ends in CleanUp, which removes that key and the VB program-settings section
    ''' of the same name. Values a test writes to the shared product key are deleted by that test
    ''' itself, either one by one or through RemoveRenameSettings.
    ''' </summary>
    Private ReadOnly section As String = "SettingsTest " & Guid.NewGuid().ToString("N")
    Private ReadOnly keyPath As String

    Public Sub New()
        ' The registry path that AutoNameConfig and the import and export read for this section.
        keyPath = "Software\BriviRex\" & section
    End Sub

    Private Sub CleanUp()
        ' False makes a missing key no error, so cleanup also works for a test that failed before
        ' creating anything.
        Registry.CurrentUser.DeleteSubKeyTree(keyPath, False)
        Try
            DeleteSetting("BriviRex", section)
        Catch ex As ArgumentException
            ' The VB section was never made, or is gone already.
        End Try
    End Sub

    <Fact>
    Public Sub ExportThenChangeThenImport_RestoresEveryKind()
        Try
            ' Writes one value of each of the five kinds export must keep. The multi-string holds
            ' XML special characters, the QWord does not fit in 32 bits, and the bytes include 0
            ' and 255.
            Using key = Registry.CurrentUser.CreateSubKey(keyPath & "\Printer")
                key.SetValue("Number", 42, RegistryValueKind.DWord)
                key.SetValue("Words", "kept text", RegistryValueKind.String)
                key.SetValue("List", {"one", "two <&>"}, RegistryValueKind.MultiString)
                key.SetValue("Big", 1234567890123L, RegistryValueKind.QWord)
                key.SetValue("Bytes", New Byte() {0, 1, 254, 255}, RegistryValueKind.Binary)
            End Using
            ' SaveSetting keeps this value in VB's own program-settings store, which the export is
            ' expected to cover as well.
            SaveSetting("BriviRex", section, "VBValue", "vb before")

            Dim file = Out("all.win2pdfsettings")
            Assert.Equal(0, Run("EXPORTSETTINGS", file))
            Dim root = Xml.Linq.XDocument.Load(file).Root
            Assert.Equal("Win2PDFSettings", root.Name.LocalName)

            ' Every value is changed, and Big is deleted, so the import has to restore changed
            ' values and recreate missing ones.
            Using key = Registry.CurrentUser.CreateSubKey(keyPath & "\Printer")
                key.SetValue("Number", 7, RegistryValueKind.DWord)
                key.SetValue("Words", "changed", RegistryValueKind.String)
                key.SetValue("List", {"changed"}, RegistryValueKind.MultiString)
                key.DeleteValue("Big")
                key.SetValue("Bytes", New Byte() {9}, RegistryValueKind.Binary)
            End Using
            SaveSetting("BriviRex", section, "VBValue", "vb after")

            Assert.Equal(0, Run("IMPORTSETTINGS", file))

            Using key = Registry.CurrentUser.OpenSubKey(keyPath & "\Printer")
                ' The kinds are checked as well as the values, so a value read back as a string of
                ' the right text would still fail.
                Assert.Equal(RegistryValueKind.DWord, key.GetValueKind("Number"))
                Assert.Equal(42, key.GetValue("Number"))
                Assert.Equal(RegistryValueKind.String, key.GetValueKind("Words"))
                Assert.Equal("kept text", key.GetValue("Words"))
                Assert.Equal(RegistryValueKind.MultiString, key.GetValueKind("List"))
                Assert.Equal({"one", "two <&>"}, DirectCast(key.GetValue("List"), String()))
                Assert.Equal(RegistryValueKind.QWord, key.GetValueKind("Big"))
                Assert.Equal(1234567890123L, key.GetValue("Big"))
                Assert.Equal(New Byte() {0, 1, 254, 255}, DirectCast(key.GetValue("Bytes"), Byte()))
            End Using
            ' The VB setting comes back to its exported value too.
            Assert.Equal("vb before", GetSetting("BriviRex", section, "VBValue", ""))
        Finally
            CleanUp()
        End Try
    End Sub

    <Fact>
    Public Sub ForeignFile_IsRefusedAndChangesNothing()
        Try
            ' This value is the one that each rejected file below must leave unchanged.
            AutoNameConfig.MySetValue(section, "Number", 3, RegistryValueKind.DWord)
            Dim foreign = Out("foreign.win2pdfsettings")
            ' A file with a foreign root element that names this test's key and a new value, 9. If
            ' the file were accepted, the value would change from 3.
            IO.File.WriteAllText(foreign, "<OtherProgram><Key path=""" & keyPath & """><Value name=""Number"" kind=""DWord"">9</Value></Key></OtherProgram>")
            Dim garbage = Out("garbage.win2pdfsettings")
            IO.File.WriteAllText(garbage, "not xml at all")
            Dim elsewhere = Out("elsewhere.win2pdfsettings")
            ' The right root element, but a key outside the program's registry tree, which must
            ' not be created.
            IO.File.WriteAllText(elsewhere, "<Win2PDFSettings version=""1""><Key path=""Software\Other""><Value name=""x"" kind=""String"">y</Value></Key></Win2PDFSettings>")

            Dim output As String = Nothing
            ' All four inputs, including a file that does not exist, must give ERROR_BAD_FORMAT
            ' and the same message.
            For Each f In {foreign, garbage, elsewhere, Out("missing.win2pdfsettings")}
                Assert.Equal(DesktopModule.ERROR_BAD_FORMAT, RunOutput(output, "IMPORTSETTINGS", f))
                Assert.Contains("Invalid settings file", output)
            Next
            ' 3 is still there, so no rejected file wrote anything, even in part.
            Assert.Equal(3, AutoNameConfig.MyGetValue(section, "Number", Nothing))
            Assert.Null(Registry.CurrentUser.OpenSubKey("Software\Other"))

            ' An export that cannot be written gives ERROR_ACCESS_DENIED.
            Assert.Equal(DesktopModule.ERROR_ACCESS_DENIED, RunOutput(output, "EXPORTSETTINGS", Out("no such folder/x.win2pdfsettings")))
            ' The export failure prints the same message as the import failures.
            Assert.Contains("Invalid settings file", output)
        Finally
            CleanUp()
        End Try
    End Sub

    <Fact>
    Public Sub MyGetSetting_WithADefault_StillReadsTheProductSectionAndTheSaveDialogKey()
        ' A value name unique to this run, because the product key is shared and is not removed
        ' afterwards.
        Dim name = "SettingsTest" & Guid.NewGuid().ToString("N")
        Try
            Using key = Registry.CurrentUser.CreateSubKey("Software\BriviRex\Win2PDF")
                key.SetValue(name, "from product")
            End Using
            Using key = Registry.CurrentUser.CreateSubKey(keyPath & "\SaveDialog")
                key.SetValue(name & "Dialog", "from dialog")
            End Using
            ' A value found only in the shared product key is returned even though a default is
            ' given.
            Assert.Equal("from product", DesktopModule.MyGetSetting("BriviRex", section, name, "default"))
            ' A value found only in the section's SaveDialog subkey is returned as well.
            Assert.Equal("from dialog", DesktopModule.MyGetSetting("BriviRex", section, name & "Dialog", "default"))
            ' Only when neither place has the name does the default come back.
            Assert.Equal("default", DesktopModule.MyGetSetting("BriviRex", section, name & "None", "default"))
        Finally
            ' Only this test's value is deleted from the shared key; False keeps a missing value
            ' from throwing.
            Using key = Registry.CurrentUser.OpenSubKey("Software\BriviRex\Win2PDF", True)
                key.DeleteValue(name, False)
            End Using
            CleanUp()
        End Try
    End Sub

    <Fact>
    Public Sub ValidFilename_ReplacesInvalidCharacters()
        ' Each of / : * ? becomes a hyphen, while % is kept so that name tokens survive.
        Assert.Equal("a-b-c-d-.pdf", AutoNameConfig.validFilename("a/b:c*d?.pdf"))
        Assert.Equal("%PDFTitle%-x.pdf", AutoNameConfig.validFilename("%PDFTitle%-x.pdf"))
        ' Nothing gives an empty string, not an exception.
        Assert.Equal("", AutoNameConfig.validFilename(Nothing))
    End Sub

    <Fact>
    Public Sub BuildSampleFileName_ExpandsTokens()
        ' Process-level variables, removed again in Finally so other tests do not see them.
        Environment.SetEnvironmentVariable("PDFSourceFile", "report")
        Environment.SetEnvironmentVariable("PDFTitle", "Q1/Q2")
        Try
            ' Each of the five tokens is expanded, and invalid characters in the supplied values
            ' are replaced: INV 12/34 becomes INV 12-34, and b:c becomes b-c.
            Assert.Equal("report-INV 12-34-north-a-b-c.pdf",
                         AutoNameConfig.BuildSampleFileName("%PDFSourceFile%-%PDFAutoNameContentField%-%PDFAutoNameContentSearch%-%PDFAutoNameContentSearch2%-%PDFAutoNameContentSearch3%.pdf",
                                                            "INV 12/34", "north", "a", "b:c"))
            ' Values taken from the environment are cleaned too: Q1/Q2 becomes Q1-Q2.
            Assert.Equal("Q1-Q2.pdf", AutoNameConfig.BuildSampleFileName("%PDFTitle%.pdf", "", "", "", ""))
            Assert.Equal(Date.Now.Year.ToString() & ".pdf", AutoNameConfig.BuildSampleFileName("%PDFYear%.pdf", Nothing, Nothing, Nothing, Nothing))
            ' A token given Nothing expands to nothing, leaving just the hyphen.
            Assert.Equal("-.pdf", AutoNameConfig.BuildSampleFileName("%PDFAutoNameContentField%-.pdf", Nothing, Nothing, Nothing, Nothing))
            ' An unknown token is left as written.
            Assert.Equal("%NoSuchVariableHere%.pdf", AutoNameConfig.BuildSampleFileName("%NoSuchVariableHere%.pdf", "", "", "", ""))
        Finally
            Environment.SetEnvironmentVariable("PDFSourceFile", Nothing)
            Environment.SetEnvironmentVariable("PDFTitle", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub RemoveLicense_WithoutHelper_SaysSoAndLicenceCheckStillRefuses()
        Dim output As String = Nothing
        ' Without the helper, the command still exits with 0 and only reports the missing helper.
        Assert.Equal(0, RunOutput(output, "REMOVELICENSE"))
        Assert.Contains("license helper win2pdf.exe was not found", output)
        Dim a = MakePdf("a.pdf", "first", "second")
        ' The licence check still refuses a licensed verb with 5 and writes no output.
        Assert.Equal(5, Run("ROTATEPAGES", a, "90", "1", Out("r.pdf")))
        Assert.False(File.Exists(Out("r.pdf")))
    End Sub

    ''' <summary>Removes what the rename dialogs and AutoNameConfig keep in the shared Win2PDF key.</summary>
    Private Shared Sub RemoveRenameSettings()
        Using key = Registry.CurrentUser.OpenSubKey("Software\BriviRex\Win2PDF", True)
            If key Is Nothing Then Return
            ' GetValueNames returns an array, so deleting values inside the loop cannot disturb
            ' the enumeration.
            For Each name In key.GetValueNames().Where(Function(n) n.StartsWith("PDFAutoRename"))
                key.DeleteValue(name)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub AutoNameConfig_SavesThePrinterSettingsThatGetContentFieldUses_AndShowsTheSampleName()
        ' Three text lines, so the content field and the word search each have a line to find.
        Dim pdf = MakePdf("invoice.pdf", "Invoice 4711" & vbLf & "Customer" & vbLf & "Jane Roe")
        Dim sample As String = Nothing
        Try
            Using form As New AutoNameConfig()
                Drive(Sub() form.ShowDialog(),
                      Function()
                          ' Typing the test's section as the printer makes the dialog save under
                          ' keyPath, which CleanUp removes.
                          Find(Of ComboBox)(form, "cboPrinter").Text = section
                          Find(Of TextBox)(form, "txtDefaultFileName").Text = "%PDFSourceFile%_%PDFAutoNameContentField%_%PDFAutoNameContentSearch%.pdf"
                          Find(Of TextBox)(form, "txtContentField").Text = "0,60,70,300,25"
                          Find(Of TextBox)(form, "txtSearchWord1").Text = "Customer"
                          ' With length 4 and direction index 1, the search takes four characters
                          ' from the line next to Customer, which gives Jane in the sample name.
                          Find(Of NumericUpDown)(form, "nudLength1").Value = 4
                          Find(Of ComboBox)(form, "cboDirection1").SelectedIndex = 1
                          Find(Of TextBox)(form, "txtSampleFile").Text = pdf
                          ' The label is read before OK, so it shows the name the dialog works out
                          ' from the sample file.
                          sample = Find(Of Label)(form, "lblSampleName").Text
                          Return Click(Find(Of Button)(form, "btnOK"))
                      End Function)
            End Using
            ' %PDFSourceFile% is the sample's name without its extension, and the content field
            ' supplied Invoice 4711.
            Assert.Equal("invoice_Invoice 4711_Jane.pdf", sample)
            Assert.Equal("Customer", AutoNameConfig.MyGetValue(section, DesktopModule.REGSTR_AUTO_NAME_CONTENT_SEARCHWORD, Nothing))
            Assert.Equal(4, AutoNameConfig.MyGetValue(section, DesktopModule.REGSTR_AUTO_NAME_CONTENT_SEARCH_FIELD_LEN, Nothing))
            Assert.Equal(1, AutoNameConfig.MyGetValue(section, DesktopModule.REGSTR_AUTO_NAME_CONTENT_SEARCH_FIELD_DIRECTION, Nothing))
            Assert.Equal("%PDFSourceFile%_%PDFAutoNameContentField%_%PDFAutoNameContentSearch%.pdf", DesktopModule.Get_infosetting(section, DesktopModule.REGSTR_DEFAULT_PDFFILENAME))
            Dim output As String = Nothing
            ' GETCONTENTFIELD reads the settings saved by the dialog and must find the same field
            ' in the PDF.
            Assert.Equal(0, RunOutput(output, "GETCONTENTFIELD", section, pdf, ""))
            Assert.Equal("Invoice 4711", output)
        Finally
            CleanUp()
        End Try
    End Sub

    <Fact>
    Public Sub AutoRename_PreviewsTheNewNames_WithTheSavedElements_PassingOverADamagedPdf_AndOkIsRefusedWithoutALicence()
        Dim a = MakePdf("a.pdf", "Invoice 111")
        Dim b = MakePdf("b.pdf", "Invoice 222")
        ' A damaged file in the same folder, which the rename preview must leave out.
        File.WriteAllText(Out("c.pdf"), "not a PDF")
        Dim preview As String() = Nothing
        Try
            ' Saved with the original name checked.
            AutoNameConfig.MySetValue("Win2PDF", "PDFAutoRenameOptions", 1, RegistryValueKind.DWord)
            Using form As New AutoNameConfig()
                Drive(Sub() form.ShowDialog(),
                      Function()
                          Find(Of ComboBox)(form, "cboPrinter").Text = section
                          Find(Of TextBox)(form, "txtSearchWord1").Text = "Invoice"
                          Find(Of TextBox)(form, "txtSampleFile").Text = a
                          Return Click(Find(Of Button)(form, "btnAutoRename"))
                      End Function,
                      Function()
                          ' The preview lists the folder's files as soon as the dialog is shown.
                          Dim rename = OpenForm("AutoRename")
                          If rename Is Nothing OrElse Find(Of ListView)(rename, "RenamePreview").Items.Count < 2 Then Return False
                          ' The search field is then put into the names (ticked afresh).
                          Dim include = Find(Of CheckBox)(rename, "chkIncludeSearchField1")
                          ' The checkbox belongs to the dialog's thread, so it is toggled there.
                          ' Turning it off and on again raises two changes, so the preview is
                          ' rebuilt with the search field.
                          include.BeginInvoke(New Action(Sub()
                                                             include.Checked = False
                                                             include.Checked = True
                                                         End Sub))
                          Return True
                      End Function,
                      Function()
                          Dim rename = OpenForm("AutoRename")
                          Dim list = Find(Of ListView)(rename, "RenamePreview")
                          ' Keeps waiting until both valid files are listed and OK is enabled,
                          ' that is, until the preview has been rebuilt.
                          If list.Items.Count < 2 OrElse Not Find(Of Button)(rename, "OK_Button").Enabled Then Return False
                          ' Old and new names are paired as old>new and sorted, so the order of
                          ' the listing does not matter.
                          preview = list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & ">" & i.SubItems(1).Text).OrderBy(Function(t) t).ToArray()
                          Return Click(Find(Of Button)(rename, "OK_Button"))
                      End Function,
                      Function() Answer("Win2PDF Desktop", "OK"),
                      Function() OpenForm("AutoRename") Is Nothing AndAlso Click(Find(Of Button)(form, "btnCancel")))
            End Using
        Finally
            RemoveRenameSettings()
            CleanUp()
        End Try
        ' Exactly two rows, so the damaged file was passed over; each new name adds the number
        ' found after Invoice.
        Assert.Equal({"a.pdf>a-111.pdf", "b.pdf>b-222.pdf"}, preview)
        ' OK was refused without a licence, so no file was renamed.
        Assert.True(File.Exists(a) AndAlso File.Exists(b), "the files keep their names")
        Assert.False(File.Exists(Out("a-111.pdf")))
    End Sub

    <Fact>
    Public Sub SettingsFileWithNoVerb_ImportsAfterTheConfirmation()
        Try
            AutoNameConfig.MySetValue(section, "Kept", "exported", RegistryValueKind.String)
            Dim file = Out("saved.win2pdfsettings")
            ' Exports directly instead of through the command line, so the file exists before Main
            ' sees it.
            Assert.True(ExportImportSettings.ExportSettings(file))
            AutoNameConfig.MySetValue(section, "Kept", "changed", RegistryValueKind.String)
            Dim result = -1
            ' Main gets only the file path. The confirmation box is answered OK, and then the
            ' import runs.
            Drive(Sub() result = DesktopModule.Main({file}),
                  Function() Answer("Win2PDF Desktop - Import Settings", "OK"))
            Assert.Equal(0, result)
            ' The value changed after the export is back to its exported text.
            Assert.Equal("exported", AutoNameConfig.MyGetValue(section, "Kept", Nothing))
        Finally
            CleanUp()
        End Try
    End Sub
End Class
