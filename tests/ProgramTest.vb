<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program as a user does, on PDFs made here, each test in a folder of its own.
''' </summary>
Public MustInherit Class ProgramTest
    Implements IDisposable

    Protected ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "w2p" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(dir)
        DesktopModule.activefile = ""
        DesktopModule._password = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>Writes a PDF with one page for each text, drawn in 14-point Helvetica from (72, 700) up, lines 20 points apart.</summary>
    Protected Function MakePdf(name As String, ParamArray texts As String()) As String
        Dim objs As New List(Of String) From {"<< /Type /Catalog /Pages 2 0 R >>", Nothing, "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"}
        Dim kids As New List(Of String)
        For Each t In texts
            Dim content = "BT /F1 14 Tf 20 TL 72 700 Td (" & t.Replace(vbLf, ") Tj T* (") & ") Tj ET"
            objs.Add("<< /Length " & content.Length & " >>" & vbLf & "stream" & vbLf & content & vbLf & "endstream")
            objs.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Resources << /Font << /F1 3 0 R >> >> /Contents " & objs.Count & " 0 R >>")
            kids.Add(objs.Count & " 0 R")
        Next
        objs(1) = "<< /Type /Pages /Kids [" & String.Join(" ", kids) & "] /Count " & texts.Length & " >>"
        Dim sb As New Text.StringBuilder("%PDF-1.4" & vbLf)
        Dim offsets As New List(Of Integer)
        For i = 0 To objs.Count - 1
            offsets.Add(sb.Length)
            sb.Append(i + 1 & " 0 obj" & vbLf & objs(i) & vbLf & "endobj" & vbLf)
        Next
        Dim xref = sb.Length
        sb.Append("xref" & vbLf & "0 " & objs.Count + 1 & vbLf & "0000000000 65535 f " & vbLf)
        For Each o In offsets
            sb.Append(o.ToString("D10") & " 00000 n " & vbLf)
        Next
        sb.Append("trailer" & vbLf & "<< /Size " & objs.Count + 1 & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
        Dim file = Path.Combine(dir, name)
        IO.File.WriteAllText(file, sb.ToString(), Text.Encoding.ASCII)
        Return file
    End Function

    Protected Function Out(name As String) As String
        Return Path.Combine(dir, name)
    End Function

    ''' <summary>Runs the program as a user does, in the test's folder, and returns its exit code; its console output goes to output.</summary>
    Protected Function RunOutput(ByRef output As String, ParamArray args As String()) As Integer
        Dim exe = New Uri(GetType(DesktopModule).Assembly.CodeBase).LocalPath
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args.Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = dir}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(psi)
            Dim text = p.StandardOutput.ReadToEndAsync()
            Dim exited = p.WaitForExit(120000)
            If Not exited Then p.Kill()
            output = text.Result
            Assert.True(exited, "the program did not end")
            Return p.ExitCode
        End Using
    End Function

    Protected Function Run(ParamArray args As String()) As Integer
        Dim output As String = Nothing
        Return RunOutput(output, args)
    End Function

    ''' <summary>Calls a Private Shared function of DesktopModule: one a verb ends in behind its licence check.</summary>
    Protected Shared Function CallPrivate(name As String, ParamArray args As Object()) As Object
        Return GetType(DesktopModule).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, args)
    End Function

    ''' <summary>The control of that name on a form of the program.</summary>
    Protected Shared Function Find(Of T As Windows.Forms.Control)(form As Windows.Forms.Form, name As String) As T
        Return DirectCast(form.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>
    ''' Opens a window of the program with show (ShowDialog, or code that shows one) and works it as
    ''' a user does: every 150 ms the next step runs on the window's thread; a step that returns False
    ''' runs again next time. Buttons are clicked through Click, after the step has returned. After
    ''' 30 s every open window is closed, so a stuck test fails rather than hangs.
    ''' </summary>
    Protected Shared Sub Drive(show As Action, ParamArray steps As Func(Of Boolean)())
        Dim done = 0, ticks = 0, busy = False
        Using timer As New Windows.Forms.Timer With {.Interval = 150}
            AddHandler timer.Tick, Sub()
                                       ' A step that lets events run (DoEvents) must not be entered again.
                                       If busy Then Return
                                       busy = True
                                       ticks += 1
                                       If ticks > 200 Then
                                           For Each f In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToList()
                                               f.Close()
                                           Next
                                       ElseIf done < steps.Length AndAlso steps(done)() Then
                                           done += 1
                                       End If
                                       busy = False
                                   End Sub
            timer.Start()
            show()
        End Using
        Assert.Equal(steps.Length, done)
    End Sub

    ''' <summary>Clicks a button once the running step has returned (a click may open a modal box).</summary>
    Protected Shared Function Click(button As Windows.Forms.Control) As Boolean
        button.BeginInvoke(New Action(Sub() DirectCast(button, Windows.Forms.IButtonControl).PerformClick()))
        Return True
    End Function

    ''' <summary>The open window with that title opened last, or Nothing.</summary>
    Protected Shared Function OpenForm(title As String) As Windows.Forms.Form
        Return Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().LastOrDefault(Function(f) f.Text = title)
    End Function

    ''' <summary>Answers an open message box with that title by the button with that text; False while there is none.</summary>
    Protected Shared Function Answer(title As String, button As String) As Boolean
        Dim box = OpenForm(title)
        Return box IsNot Nothing AndAlso Click(box.Controls.OfType(Of Windows.Forms.Button)().Single(Function(b) b.Text = button))
    End Function

    ''' <summary>Waits up to a minute for file to appear; True when it has.</summary>
    Protected Shared Function Arrived(file As String) As Boolean
        Dim watch = Stopwatch.StartNew()
        Do Until IO.File.Exists(file) OrElse watch.ElapsedMilliseconds > 60000
            Threading.Thread.Sleep(200)
        Loop
        Return IO.File.Exists(file)
    End Function

    Protected Shared Function Pages(file As String) As String()
        Using doc = UglyToad.PdfPig.PdfDocument.Open(file)
            Return doc.GetPages().Select(Function(p) p.Text).ToArray()
        End Using
    End Function

End Class
