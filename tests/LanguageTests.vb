Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports Se.Language

''' <summary>
''' Embedded look-ups and the edit dialog run in LanguageProbe, a program of its own started from a
''' fresh copy of its folder; edit mode on files runs here.
''' </summary>
Public Class LanguageTests
    Implements IDisposable
    ''' <summary>
    ''' The folder of the test assembly, from which each probe copy and the .resx files are taken.
    ''' </summary>
    Private Shared ReadOnly Here As String = Path.GetDirectoryName(GetType(LanguageTests).Assembly.Location)
    ''' <summary>The folders of one test, removed after it.</summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "se-language-" & Guid.NewGuid().ToString("N"))

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit builds a new instance for each test, so every test gets its own Root, and Dispose
        ' removes it with everything inside.
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
    End Sub

    ''' <summary>Runs the probe in folder, first a copy of the probe with its texts, and reads its lines.</summary>
    Private Function RunProbe(ByRef folder As String, ByVal args As String) As Dictionary(Of String, String)
        ' With no folder, a fresh copy is made, with a "de" subfolder for the satellite assembly.
        ' Because folder is ByRef, the caller gets the path back and can run the probe again in
        ' the same copy or read files it wrote.
        If folder Is Nothing Then
            folder = Path.Combine(Root, "probe-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Path.Combine(folder, "de"))
            For Each name As String In {"LanguageProbe.exe", "SeLanguage.dll", "ProbeTexts.resx", "ProbeTexts.de.resx", "TranslatorLanguage.resx", "de/LanguageProbe.resources.dll"}
                File.Copy(Path.Combine(Here, name), Path.Combine(folder, name))
            Next
        End If
        ' The probe runs under mono. Its path is quoted so a temp path with spaces survives, and
        ' args are appended as given.
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(folder, "LanguageProbe.exe") & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' LANG=C keeps the host's locale out of the probe. SwitchRules expects "culture=" to be
        ' empty, the invariant culture's name, when no valid switch is given.
        start.EnvironmentVariables("LANG") = "C"
        Dim lines As New Dictionary(Of String, String)
        Using p As Process = Process.Start(start)
            ' Reading all output before WaitForExit avoids a hang when the child fills the pipe
            ' and blocks. The wait then only checks that it ended within 30 s.
            Dim output As String = p.StandardOutput.ReadToEnd()
            Assert.True(p.WaitForExit(30000))
            For Each line As String In output.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim i As Integer = line.IndexOf("="c)
                ' Only the first "=" splits a line, so values may contain "="; "culture=" gives an
                ' empty value. Lines starting with "=" or lacking one are dropped, and a repeated
                ' key keeps its last value.
                If i > 0 Then lines(line.Substring(0, i)) = line.Substring(i + 1)
            Next
        End Using
        Return lines
    End Function

    Private Function RunProbe(ByVal args As String) As Dictionary(Of String, String)
        Dim folder As String = Nothing
        Return RunProbe(folder, args)
    End Function

    <Fact>
    Public Sub GermanWithNeutralFallback()
        Dim r = RunProbe("-lng:de")
        Assert.Equal("Hallo", r("hello"))
        ' TXT_NEUTRAL has no German entry, so the neutral text comes through.
        Assert.Equal("Neutral only", r("neutral"))
        Assert.Equal("Vorname:", r("label"))
    End Sub

    <Fact>
    Public Sub TagsAreTranslatedJoinedOrShownRaw()
        Dim r = RunProbe("-lng:de")
        Assert.Equal("Titel", r("title"))
        ' The two looked-up texts are joined with no separator: "Hallo" + "Vorname" gives
        ' "HalloVorname". An unknown key leaves the raw tag as the text.
        Assert.Equal("HalloVorname", r("joined"))
        Assert.Equal("TXT_UNKNOWN", r("unknown"))
    End Sub

    <Fact>
    Public Sub SwitchRules()
        ' The three-letter "eng" is accepted and yields an "en…" culture.
        Dim eng = RunProbe("-lng:eng")
        Assert.StartsWith("en", eng("culture"))
        Assert.Equal("Hello", eng("hello"))
        ' A value with an extra ":x" is ignored as a whole, so the culture stays invariant and
        ' texts stay neutral. The next run shows that upper-case "-LNG" itself is accepted.
        Dim ignored = RunProbe("-LNG:de:x")
        Assert.Equal("", ignored("culture"))
        Assert.Equal("Hello", ignored("hello"))
        Assert.Equal("Hallo", RunProbe("-LNG:de")("hello"))
    End Sub

    <Fact>
    Public Sub EditDialogSavesOnOkAndTranslatesAgain()
        Dim folder As String = Nothing
        ' The first run edits with "ok:Servus". Folder comes back filled, so the assertions and
        ' the second run use the same copy.
        Dim r = RunProbe(folder, "-lng:de -editlng:yes ok:Servus")
        ' Even with -lng:de the dialog captions are English. "shown" holds the property, the
        ' neutral text and the current German text.
        Assert.Equal("Text type:|Default language:|New text:|OK|Cancel", r("dialog"))
        Assert.Equal("Text|Hello|Hallo", r("shown"))
        Assert.Equal("Servus", r("after"))
        Assert.Contains("<value>Servus</value>", File.ReadAllText(Path.Combine(folder, "ProbeTexts.de.resx")))
        ' Edit mode reads the changed file at once.
        Assert.Equal("Servus", RunProbe(folder, "-lng:de -editlng:yes")("hello"))
    End Sub

    <Fact>
    Public Sub EditDialogAddsAMissingEntry()
        Dim folder As String = Nothing
        ' An empty run only creates the probe copy. Renaming the key afterwards leaves the German
        ' file without TXT_HELLO.
        RunProbe(folder, "")
        Dim file As String = Path.Combine(folder, "ProbeTexts.de.resx")
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("TXT_HELLO", "TXT_OTHER"))
        Dim r = RunProbe(folder, "-lng:de -editlng:yes ok:Moin")
        ' With no German entry, the new-text box starts with the neutral "Hello". Saving then adds
        ' a new data element for the key.
        Assert.Equal("Text|Hello|Hello", r("shown"))
        Assert.Contains("<data name=""TXT_HELLO"">", IO.File.ReadAllText(file))
        Assert.Equal("Moin", r("after"))
    End Sub

    <Fact>
    Public Sub EditDialogCancelKeepsTheFile()
        Dim folder As String = Nothing
        Dim r = RunProbe(folder, "-lng:de -editlng:yes cancel:Nein")
        Assert.Equal("Hallo", r("after"))
        ' Cancel must leave the copied file byte for byte equal to the source file.
        Assert.Equal(File.ReadAllText(Path.Combine(Here, "ProbeTexts.de.resx")), File.ReadAllText(Path.Combine(folder, "ProbeTexts.de.resx")))
    End Sub

    <Fact>
    Public Sub ControlWithoutTextsGivesMessageAndClipboard()
        Dim r = RunProbe("-lng:de -editlng:yes nokeys")
        Assert.Equal("Translation", r("message"))
        Assert.Equal("lblHello", r("clipboard"))
        Assert.False(r.ContainsKey("dialog"))
    End Sub

    <Fact>
    Public Sub EditDialogKeepsEditsAcrossEntries()
        ' The dialog runs in this process, so its culture is set on the test thread.
        ' TranslatorLanguage.resx is copied into a private folder that SetData is given.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("en")
        Dim folder As String = Path.Combine(Root, "own")
        Dim file As String = Path.Combine(folder, "TranslatorLanguage.resx")
        Directory.CreateDirectory(folder)
        IO.File.Copy(Path.Combine(Here, "TranslatorLanguage.resx"), file)
        Using f As New frmEditRessource("TranslatorLanguage")
            Dim c = Function(name As String) f.Controls.Find(name, True)(0)
            ' A key may keep its control name; the list shows the part after the dot.
            f.SetData(New SortedList(Of String, String) From {{"btn.Cancel", "TEXT_CANCEL"}, {"btn.Text", "TEXT_OK"}}, folder)
            ' The SortedList puts "btn.Cancel" at index 0 and "btn.Text" at index 1, so the combo
            ' starts on Cancel and the new-text box shows its current text.
            Dim texts As ComboBox = c("cboTexts")
            f.Show()
            Assert.Equal("Cancel|Cancel", texts.Text & "|" & c("txtNewText").Text)
            ' Switching entries and back shows that the unsaved "Abort" is kept per entry. Button1
            ' then writes it to the file.
            c("txtNewText").Text = "Abort"
            texts.SelectedIndex = 1
            Assert.Equal("OK", c("txtNewText").Text)
            texts.SelectedIndex = 0
            Assert.Equal("Abort", c("txtNewText").Text)
            CType(c("Button1"), Button).PerformClick()
        End Using
        Assert.Contains("<value>Abort</value>", IO.File.ReadAllText(file))
        ' No texts at all leave an empty list.
        Using f As New frmEditRessource("TranslatorLanguage")
            ' An empty key list gives zero items, and no selection is made.
            f.SetData(New SortedList(Of String, String), folder)
            Assert.Equal(0, CType(f.Controls.Find("cboTexts", True)(0), ComboBox).Items.Count)
        End Using
    End Sub

    ''' <summary>Writes T.resx and T.de.resx into a new folder.</summary>
    Private Function TextFolder() As String
        ' File.Copy does not overwrite, so this may run only once per test, since Root\texts is
        ' the same path each time.
        Dim folder As String = Path.Combine(Root, "texts")
        Directory.CreateDirectory(folder)
        File.Copy(Path.Combine(Here, "ProbeTexts.resx"), Path.Combine(folder, "T.resx"))
        File.Copy(Path.Combine(Here, "ProbeTexts.de.resx"), Path.Combine(folder, "T.de.resx"))
        Return folder
    End Function

    Private Shared Function EditTranslator(ByVal folder As String, ByVal culture As String) As Translator
        ' The culture must be set before Initialize, and EditMode is switched on after it.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(culture)
        Dim t As New Translator
        t.Initialize("T", folder)
        t.EditMode = True
        Return t
    End Function

    <Fact>
    Public Sub EditModeReadsTheFilesLive()
        Dim folder As String = TextFolder()
        Dim t As Translator = EditTranslator(folder, "de-DE")
        ' "de-DE" uses T.de.resx, and keys missing there fall back to T.resx. The rewrite on disk
        ' shows up at the next GetText with no new Initialize.
        Assert.Equal("Hallo", t.GetText("TXT_HELLO"))
        Assert.Equal("Neutral only", t.GetText("TXT_NEUTRAL"))
        File.WriteAllText(Path.Combine(folder, "T.de.resx"), File.ReadAllText(Path.Combine(folder, "T.de.resx")).Replace("Hallo", "Grüß Gott"))
        Assert.Equal("Grüß Gott", t.GetText("TXT_HELLO"))
        ' Only exactly "en" reads the neutral file itself.
        Assert.Equal("Hello", EditTranslator(folder, "en").GetText("TXT_HELLO"))
    End Sub

    <Fact>
    Public Sub SaveWritesTheHeldFile()
        Dim folder As String = TextFolder()
        Dim t As Translator = EditTranslator(folder, "de-DE")
        Assert.Equal("Hallo", t.GetText("TXT_HELLO"))
        Dim file As String = Path.Combine(folder, "T.de.resx")
        ' The file is first replaced by an empty root. Save then restores "Hallo", which shows it
        ' writes the texts the translator holds rather than reading the file again.
        IO.File.WriteAllText(file, "<root/>")
        t.Save()
        Assert.Contains("<value>Hallo</value>", IO.File.ReadAllText(file))
    End Sub
End Class
