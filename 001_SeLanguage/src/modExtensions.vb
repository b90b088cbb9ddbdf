' Wraps one shared Translator for the application. Initialize applies the command-line switches
' -lng:<culture> and -editlng:yes, then initializes the translator with a resource name, and
' GetText, AddForm and EditMode delegate to that translator. SetTextFromResource fills a string
' from either the shared translator or a given one. EditLanguageResource is an extension that
' collects one control's text keys, opens frmEditRessource for them and then retranslates the
' containing form through ITranslate. TranslateFromTags walks a form's controls depth-first and
' replaces properties whose source property holds a "TXT_" name with the looked-up text.
Imports System.Runtime.InteropServices
Imports System.Collections.ObjectModel

Public Module modExtensions

    ''' <summary>
    ''' The shared translator. frmEditRessource reads its edit mode and, for files other than its
    ''' own, its texts.
    ''' </summary>
    Dim m_DefaultTranslator As New Translator

    Public Sub Initialize(ByVal sResourceFileNameWithoutPath As String, Optional ByVal CommandLineArgs As ReadOnlyCollection(Of String) = Nothing)
        If Not CommandLineArgs Is Nothing Then
            For Each arg As String In CommandLineArgs
                ' Only arguments with exactly one colon are used, so "-lng:de" counts while "-lng"
                ' and "-lng:a:b" are ignored. The switch name is case-insensitive, but the value
                ' "eng" is mapped to "en" only in lower case.
                Dim a() As String = arg.Split(":")
                If a.Length = 2 Then
                    If a(0).ToLower = "-lng" Then
                        If (a(1)) = "eng" Then
                            a(1) = "en"
                        End If
                        ' ChangeUICulture throws for a culture name it does not know, and that
                        ' exception leaves Initialize.
                        My.Application.ChangeUICulture(a(1))
                    ElseIf a(0).ToLower = "-editlng" Then
                        ' Only "yes" turns edit mode on. Any other value leaves it as it was.
                        If (a(1).ToLower = "yes") Then
                            EditMode = True
                        End If
                    End If
                End If
            Next
        End If
        m_DefaultTranslator.Initialize(sResourceFileNameWithoutPath, "")
    End Sub

    Public Sub AddForm(ByVal Form As Windows.Forms.Control)
        m_DefaultTranslator.AddForm(Form)
    End Sub

    Public Function GetText(ByVal TextName As String) As String
        Return m_DefaultTranslator.GetText(TextName)
    End Function

    Public Property EditMode() As Boolean
        Get
            Return m_DefaultTranslator.EditMode
        End Get
        Set(ByVal value As Boolean)
            m_DefaultTranslator.EditMode = value
        End Set
    End Property

    Public Sub SetTextFromResource(ByRef s As String, ByVal c As Windows.Forms.Control, ByVal TextName As String, ByVal TranslatorInstance As Translator, Optional ByVal sPropertyName As String = "Text", Optional ByVal sPostFix As String = "")
        If TranslatorInstance Is Nothing Then
            TranslatorInstance = m_DefaultTranslator
        End If
        ' The second key is "ControlName.PropertyName", so btnOk with the defaults gives
        ' "btnOk.Text". The postfix is appended after the lookup. When no translator is given, the
        ' shared one is used.
        s = TranslatorInstance.GetText(TextName, c.Name.ToString & "." & sPropertyName) & sPostFix
    End Sub

    ''' <summary>
    ''' This overload takes the name as a string, for items that are not Controls.
    ''' </summary>
    Public Sub SetTextFromResource(ByRef s As String, ByVal ControlName As String, ByVal TextName As String, ByVal TranslatorInstance As Translator, Optional ByVal sPropertyName As String = "Text", Optional ByVal sPostFix As String = "")
        If TranslatorInstance Is Nothing Then
            TranslatorInstance = m_DefaultTranslator
        End If
        s = TranslatorInstance.GetText(TextName, ControlName & "." & sPropertyName) & sPostFix
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub EditLanguageResource(ByVal c As Control, ByVal sResourcePath As String, ByVal sResourceFilenameWithoutPath As String, ByVal TextKeys As Dictionary(Of String, String))
        ' Keys have the form "ControlName.Property". Only keys whose first segment equals c.Name
        ' are kept, stored under their second segment, so "btnOk.Text" becomes "Text" mapped to
        ' its text name. Keys that share control and second segment, such as "a.Text.x" and
        ' "a.Text.y", make Add throw.
        Dim ControlTexts As New SortedList(Of String, String)
        For Each key As String In TextKeys.Keys
            Dim a() As String = key.Split(".")
            If a.Length > 1 Then
                If a(0) = c.Name Then
                    ControlTexts.Add(a(1), TextKeys(key))
                End If
            End If
        Next
        If ControlTexts.Count > 0 Then
            ' The form is retranslated after the dialog closes, whether it was saved or cancelled.
            ' Dispose is needed because a form shown with ShowDialog is not disposed when it
            ' closes.
            Dim frm As New frmEditRessource(sResourceFilenameWithoutPath)
            frm.SetData(ControlTexts, sResourcePath)
            frm.ShowDialog()
            frm.Dispose()
            Call p_callTranslate(c)
        Else
            If c.Name <> "" Then
                MsgBox("Controlname unknown: " & c.Name & ". Name is now at clipboard.", MsgBoxStyle.OkOnly, "Translation")
                ' Only reached with a non-empty name, which Clipboard.SetText requires.
                Call p_SetClipoardText(c.Name)
            Else
                MsgBox("Controlname not set" & c.ToString, MsgBoxStyle.OkOnly, "Translation")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks up Parent until it reaches a Form, then calls its Translate. The form must implement
    ''' ITranslate or DirectCast throws. A control with no Form ancestor does nothing.
    ''' </summary>
    Private Sub p_callTranslate(ByVal c As Control)
        If c Is Nothing Then
            Exit Sub
        End If
        If TypeOf c Is Form Then
            DirectCast(c, ITranslate).Translate()
        Else
            If Not c.Parent Is Nothing Then
                p_callTranslate(c.Parent)
            End If
        End If
    End Sub

    Public Sub TranslateFromTags(ByVal form As Form)
        ' The form's own Text comes from its Tag. The overload below handles only children, never
        ' the control itself.
        Call p_SetPropertyFromProperty(form, "Text")
        For Each c As Control In form.Controls
            Call p_SearchForTags(c)
        Next
    End Sub

    Public Sub TranslateFromTags(ByVal Control As Control)
        For Each c As Object In Control.Controls
            Call p_SearchForTags(c)
        Next
    End Sub

    Private Sub p_SearchForTags(ByVal c As Object)
        Debug.Print(c.name)
        ' Children are handled before the control itself, through every level of nesting.
        If TypeOf c Is Control Then
            For Each ch As Control In DirectCast(c, Control).Controls
                Call p_SearchForTags(ch)
            Next
        End If
        Call p_SetAllKnownTextFromressource(c)
    End Sub

    Private Sub p_SetAllKnownTextFromressource(ByVal c As Object)
        ' Text is read from Tag, while Tooltip and WatermarkText are replaced from their own
        ' current value.
        Call p_SetPropertyFromProperty(c, "Text")
        Call p_SetPropertyFromProperty(c, "Tooltip", "Tooltip")
        Call p_SetPropertyFromProperty(c, "WatermarkText", "WatermarkText")
    End Sub

    Private Sub p_SetCaptionFromTag(ByVal c As Object)
        Dim members() As System.Reflection.MemberInfo
        'Caption
        members = c.GetType.GetMember("Caption")
        If members.Length = 1 Then
            If (Not (c.Caption Is Nothing) AndAlso c.Caption.ToString().StartsWith("TXT_")) Then
                c.Caption = modExtensions.GetText(c.Caption.ToString)
            End If
        End If
    End Sub

    Private Sub p_SetPropertyFromProperty(ByVal Control As Object, ByVal PropertyName As String, Optional ByVal PropertyWithTextName As String = "Tag")
        ' Missing properties and Nothing values are skipped. A value is used as a text name only
        ' if it starts with "TXT_", so a Tag of "TXT_OK" sets Text to the text found for "TXT_OK".
        Dim pi As Reflection.PropertyInfo = Control.GetType.GetProperty(PropertyWithTextName)
        If Not pi Is Nothing Then
            Dim o As Object = pi.GetValue(Control, Nothing)
            If Not o Is Nothing Then
                If o.ToString.StartsWith("TXT_") Then
                    Call p_SetPropertyByName(Control, PropertyName, p_GetTextFromTextName(o.ToString))
                End If
            End If
        End If
    End Sub

    Private Sub p_SetToolFromTooltipText(ByVal c As Object)
        Dim members() As System.Reflection.MemberInfo
        'Tooltip
        members = c.GetType.GetMember("Tooltip")
        If members.Length = 1 Then
            If (Not (c.Tooltip Is Nothing) AndAlso c.Tooltip.ToString().StartsWith("TXT_")) Then
                c.Tooltip = modExtensions.GetText(c.Tooltip.ToString)
            End If
        End If
    End Sub

    Private Sub p_SetWatermarkFromTooltipText(ByVal c As Object)
        Dim members() As System.Reflection.MemberInfo
        'TextWatermark
        members = c.GetType.GetMember("WatermarkText")
        If members.Length = 1 Then
            If (Not (c.WatermarkText Is Nothing) AndAlso c.WatermarkText.ToString().StartsWith("TXT_")) Then
                c.WatermarkText = modExtensions.GetText(c.WatermarkText.ToString)
            End If
        End If
    End Sub

    Private Sub p_SetPropertyByName(ByVal Control As Object, ByVal sPropertyName As String, ByVal sText As String)
        ' An unknown property name is ignored. A property that does not take a string makes
        ' SetValue throw.
        Dim pi As Reflection.PropertyInfo = Control.GetType.GetProperty(sPropertyName)
        If Not pi Is Nothing Then
            pi.SetValue(Control, sText, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Names joined by "|" are looked up one by one and concatenated, so "TXT_A|TXT_B" gives
    ''' GetText("TXT_A") &amp; GetText("TXT_B"). A name without a text comes back as itself, and if
    ''' all come back empty, the raw name is shown, so a missing text stays visible.
    ''' </summary>
    Private Function p_GetTextFromTextName(ByVal sTextName As String) As String
        Dim sReturnString = ""
        Dim a() As String = sTextName.Split("|")
        For n As Integer = 0 To a.Length - 1
            sReturnString &= GetText(a(n))
        Next
        If sReturnString = "" Then
            sReturnString = sTextName
        End If
        Return sReturnString
    End Function

    <STAThread()> Private Sub p_SetClipoardText(ByVal sText As String)
        Clipboard.Clear()
        Clipboard.SetText(sText)
    End Sub

End Module
