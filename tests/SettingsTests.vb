Imports Microsoft.Win32

''' <summary>
''' Settings export and import, the auto-naming helpers of AutoNameConfig, and licence removal.
''' The registry is the one under the shared HOME (~/.mono/registry), so each test works in keys
''' of its own and removes them.
''' </summary>
Public Class SettingsTests
    Inherits ProgramTest

    Private ReadOnly section As String = "SettingsTest " & Guid.NewGuid().ToString("N")
    Private ReadOnly keyPath As String

    Public Sub New()
        keyPath = "Software\BriviRex\" & section
    End Sub

    Private Sub CleanUp()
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
            Using key = Registry.CurrentUser.CreateSubKey(keyPath & "\Printer")
                key.SetValue("Number", 42, RegistryValueKind.DWord)
                key.SetValue("Words", "kept text", RegistryValueKind.String)
                key.SetValue("List", {"one", "two <&>"}, RegistryValueKind.MultiString)
                key.SetValue("Big", 1234567890123L, RegistryValueKind.QWord)
                key.SetValue("Bytes", New Byte() {0, 1, 254, 255}, RegistryValueKind.Binary)
            End Using
            SaveSetting("BriviRex", section, "VBValue", "vb before")

            Dim file = Out("all.win2pdfsettings")
            Assert.Equal(0, Run("EXPORTSETTINGS", file))
            Dim root = Xml.Linq.XDocument.Load(file).Root
            Assert.Equal("Win2PDFSettings", root.Name.LocalName)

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
            Assert.Equal("vb before", GetSetting("BriviRex", section, "VBValue", ""))
        Finally
            CleanUp()
        End Try
    End Sub

    <Fact>
    Public Sub ForeignFile_IsRefusedAndChangesNothing()
        Try
            AutoNameConfig.MySetValue(section, "Number", 3, RegistryValueKind.DWord)
            Dim foreign = Out("foreign.win2pdfsettings")
            IO.File.WriteAllText(foreign, "<OtherProgram><Key path=""" & keyPath & """><Value name=""Number"" kind=""DWord"">9</Value></Key></OtherProgram>")
            Dim garbage = Out("garbage.win2pdfsettings")
            IO.File.WriteAllText(garbage, "not xml at all")
            Dim elsewhere = Out("elsewhere.win2pdfsettings")
            IO.File.WriteAllText(elsewhere, "<Win2PDFSettings version=""1""><Key path=""Software\Other""><Value name=""x"" kind=""String"">y</Value></Key></Win2PDFSettings>")

            Dim output As String = Nothing
            For Each f In {foreign, garbage, elsewhere, Out("missing.win2pdfsettings")}
                Assert.Equal(DesktopModule.ERROR_BAD_FORMAT, RunOutput(output, "IMPORTSETTINGS", f))
                Assert.Contains("Invalid settings file", output)
            Next
            Assert.Equal(3, AutoNameConfig.MyGetValue(section, "Number", Nothing))
            Assert.Null(Registry.CurrentUser.OpenSubKey("Software\Other"))

            ' An export that cannot be written gives ERROR_ACCESS_DENIED.
            Assert.Equal(DesktopModule.ERROR_ACCESS_DENIED, RunOutput(output, "EXPORTSETTINGS", Out("no such folder/x.win2pdfsettings")))
            Assert.Contains("Invalid settings file", output)
        Finally
            CleanUp()
        End Try
    End Sub

    <Fact>
    Public Sub ValidFilename_ReplacesInvalidCharacters()
        Assert.Equal("a-b-c-d-.pdf", AutoNameConfig.validFilename("a/b:c*d?.pdf"))
        Assert.Equal("%PDFTitle%-x.pdf", AutoNameConfig.validFilename("%PDFTitle%-x.pdf"))
        Assert.Equal("", AutoNameConfig.validFilename(Nothing))
    End Sub

    <Fact>
    Public Sub BuildSampleFileName_ExpandsTokens()
        Environment.SetEnvironmentVariable("PDFSourceFile", "report")
        Environment.SetEnvironmentVariable("PDFTitle", "Q1/Q2")
        Try
            Assert.Equal("report-INV 12-34-north-a-b-c.pdf",
                         AutoNameConfig.BuildSampleFileName("%PDFSourceFile%-%PDFAutoNameContentField%-%PDFAutoNameContentSearch%-%PDFAutoNameContentSearch2%-%PDFAutoNameContentSearch3%.pdf",
                                                            "INV 12/34", "north", "a", "b:c"))
            Assert.Equal("Q1-Q2.pdf", AutoNameConfig.BuildSampleFileName("%PDFTitle%.pdf", "", "", "", ""))
            Assert.Equal(Date.Now.Year.ToString() & ".pdf", AutoNameConfig.BuildSampleFileName("%PDFYear%.pdf", Nothing, Nothing, Nothing, Nothing))
            Assert.Equal("-.pdf", AutoNameConfig.BuildSampleFileName("%PDFAutoNameContentField%-.pdf", Nothing, Nothing, Nothing, Nothing))
            Assert.Equal("%NoSuchVariableHere%.pdf", AutoNameConfig.BuildSampleFileName("%NoSuchVariableHere%.pdf", "", "", "", ""))
        Finally
            Environment.SetEnvironmentVariable("PDFSourceFile", Nothing)
            Environment.SetEnvironmentVariable("PDFTitle", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub RemoveLicense_WithoutHelper_SaysSoAndLicenceCheckStillRefuses()
        Dim output As String = Nothing
        Assert.Equal(0, RunOutput(output, "REMOVELICENSE"))
        Assert.Contains("license helper win2pdf.exe was not found", output)
        Dim a = MakePdf("a.pdf", "first", "second")
        Assert.Equal(5, Run("ROTATEPAGES", a, "90", "1", Out("r.pdf")))
        Assert.False(File.Exists(Out("r.pdf")))
    End Sub
End Class
