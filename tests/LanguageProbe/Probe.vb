''' <summary>
''' Uses Se.Language as a program does, with its own embedded ProbeTexts, and prints what it gets,
''' one "name=text" a line, for the tests that start it. With "ok:TEXT", "cancel:TEXT" or "nokeys"
''' it edits the texts of its label through the edit dialog, which a timer drives.
''' </summary>
Module Probe
    ''' <summary>
    ''' Ticks every 50 ms once started and are handled by Driver_Tick. The probe starts it just
    ''' before the blocking edit call, and the ticks reach the probe while the dialog is open.
    ''' </summary>
    Private WithEvents Driver As New Timer With {.Interval = 50}
    ''' <summary>
    ''' Holds "", "ok", "cancel" or "nokeys". The empty value selects the tag-translation run in
    ''' Main. When several action arguments are given, the last one wins.
    ''' </summary>
    Private Action As String = ""
    Private NewText As String = ""

    Private Class ProbeForm
        Inherits Form
        Implements ITranslate
        ''' <summary>
        ''' The Name lblHello is what the key "lblHello.Text" in Main refers to when the texts are
        ''' handed to the edit dialog.
        ''' </summary>
        Public ReadOnly Hello As New Label With {.Name = "lblHello"}

        Public Sub New()
            Controls.Add(Hello)
            Translate()
        End Sub

        Public Sub Translate() Implements ITranslate.Translate
            SetTextFromResource(Hello.Text, Hello, "TXT_HELLO", Nothing)
        End Sub
    End Class

    Sub Main()
        For Each arg As String In My.Application.CommandLineArgs
            ' Example: "ok:Servus" splits to Action "ok", and Substring(2) gives ":Servus", which
            ' TrimStart turns into "Servus". "nokeys" leaves NewText empty. Switches such as
            ' "-lng:de" match none of these, so only Initialize sees them.
            If arg = "nokeys" OrElse arg.StartsWith("ok:") OrElse arg.StartsWith("cancel:") Then
                Action = arg.Split(":"c)(0)
                NewText = arg.Substring(Action.Length).TrimStart(":"c)
            End If
        Next
        ' All arguments go to Initialize, the probe's own action words included. The tests pass
        ' the -lng and -editlng switches this way.
        Initialize("ProbeTexts", My.Application.CommandLineArgs)
        Console.WriteLine("culture=" & Threading.Thread.CurrentThread.CurrentUICulture.Name)
        Console.WriteLine("hello=" & GetText("TXT_HELLO"))
        Console.WriteLine("neutral=" & GetText("TXT_NEUTRAL"))
        Dim s As String = ""
        ' For "-lng:de" the tests expect "Vorname:", so the ":" handed in here shows up after the
        ' looked-up text.
        SetTextFromResource(s, "lblName", "TXT_NAME", Nothing, "Text", ":")
        Console.WriteLine("label=" & s)

        ' Tests three tag cases: a label nested inside a panel, a "A|B" tag that names two keys,
        ' and a tag with no matching entry.
        If Action = "" Then
            Dim f As New Form With {.Tag = "TXT_TITLE"}
            Dim p As New Panel
            Dim joined As New Label With {.Tag = "TXT_HELLO|TXT_NAME"}
            Dim unknown As New Label With {.Tag = "TXT_UNKNOWN"}
            p.Controls.Add(joined)
            f.Controls.Add(p)
            f.Controls.Add(unknown)
            TranslateFromTags(f)
            Console.WriteLine("title=" & f.Text)
            Console.WriteLine("joined=" & joined.Text)
            Console.WriteLine("unknown=" & unknown.Text)
        Else
            Dim f As New ProbeForm
            f.Show()
            Dim keys As New Dictionary(Of String, String)
            ' With "nokeys" the dictionary stays empty. The tests then expect a message box and
            ' the control name on the clipboard, and no dialog.
            If Action <> "nokeys" Then keys.Add("lblHello.Text", "TXT_HELLO")
            Driver.Start()
            ' The entry assembly's folder is the test's private copy of the probe, so saved .resx
            ' files land where the test reads them.
            f.Hello.EditLanguageResource(IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location), "ProbeTexts", keys)
            Driver.Stop()
            Console.WriteLine("after=" & f.Hello.Text)
            If Action = "nokeys" Then Console.WriteLine("clipboard=" & Clipboard.GetText())
        End If
    End Sub

    ''' <summary>Plays the user of the modal dialog or message box that is open.</summary>
    Private Sub Driver_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Driver.Tick
        ' ToArray takes a snapshot, because clicking a button or closing a form changes OpenForms
        ' during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If f.Name = "frmEditRessource" Then
                ' Stopping first keeps a later tick from acting on the same dialog a second time.
                Driver.Stop()
                ' Find searches nested containers, and the (0) throws if no control has that name.
                Dim c = Function(name As String) f.Controls.Find(name, True)(0)
                Console.WriteLine("dialog=" & String.Join("|", c("lblPropertyName").Text, c("lblDefaultTXT").Text, c("lblContent").Text, c("Button1").Text, c("Button2").Text))
                Console.WriteLine("shown=" & c("cboTexts").Text & "|" & c("txtDefaultLanguageText").Text & "|" & c("txtNewText").Text)
                c("txtNewText").Text = NewText
                ' Any action other than "ok" clicks Button2, which the tests see captioned
                ' "Cancel".
                CType(c(If(Action = "ok", "Button1", "Button2")), Button).PerformClick()
            ElseIf f.Modal Then
                Driver.Stop()
                Console.WriteLine("message=" & f.Text)
                f.Close()
            End If
        Next
    End Sub
End Module
