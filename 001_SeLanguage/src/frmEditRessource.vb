''' <summary>
''' A dialog that edits the texts of one resx resource file for the current UI culture. SetData
''' fills the combo box with the text names and loads two XML documents: the culture-specific resx,
''' which is edited, and the neutral resx, which is only read to show the default text. Picking an
''' entry finds or creates that text's data element in the culture document and points m_ActNode at
''' it. TextChanged then copies the text box into that element, and OK saves the whole document.
''' SetData must run before the dialog is shown, because the handlers index into m_ControlTexts and
''' query the loaded documents.
''' </summary>
Public Class frmEditRessource
    Implements ITranslate

    Private m_cTranslator As New Translator
    Private m_LngFile As New System.Xml.XmlDocument
    Private m_LngDefaultFile As New System.Xml.XmlDocument
    ''' <summary>
    ''' Its values are the resource data names, looked up by the combo's selected index, so its
    ''' order has to match the combo items.
    ''' </summary>
    Private m_ControlTexts As SortedList(Of String, String)
    ''' <summary>
    ''' This is the data element of the selected text in m_LngFile and the target of TextChanged. It
    ''' is Nothing until the first selection.
    ''' </summary>
    Private m_ActNode As Xml.XmlNode
    Private m_sRessourePath As String
    Private m_sResourceFilenameWithoutPath As String

    Public Sub New(ByVal sResourceFilenameWithoutPath As String)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        m_sResourceFilenameWithoutPath = sResourceFilenameWithoutPath
        ' The dialog's own captions come from the "TranslatorLanguage" resource through this
        ' private translator. Edit mode is copied from the shared translator only when another
        ' file is being edited.
        Call m_cTranslator.Initialize("TranslatorLanguage", "")
        Call m_cTranslator.AddForm(Me)
        If m_sResourceFilenameWithoutPath <> "TranslatorLanguage" Then
            m_cTranslator.EditMode = modExtensions.EditMode
        End If
        Call Me.Translate()
    End Sub

    Public Sub SetData(ByVal ControlTexts As SortedList(Of String, String), ByVal sRessourcePath As String)
        m_ControlTexts = ControlTexts
        m_sRessourePath = sRessourcePath

        For Each kvp As KeyValuePair(Of String, String) In ControlTexts
            ' Each entry shows the key after its first dot, and a key without a dot stays whole
            ' because InStr then returns 0. The entries keep the order of m_ControlTexts, so the
            ' selected index finds the text name.
            cboTexts.Items.Add(kvp.Key.Substring(InStr(kvp.Key, ".")))
        Next

        ' With no resolver, the documents do not fetch external DTDs or entities while loading.
        m_LngFile.XmlResolver = Nothing
        m_LngDefaultFile.XmlResolver = Nothing
        m_LngFile.Load(p_GetRessourceFileName)
        m_LngDefaultFile.Load(p_GetDefaultRessourceFileName)

        If (cboTexts.Items.Count > 0) Then
            ' Setting the index raises SelectedValueChanged, which finds or creates the first
            ' entry's element in the culture document.
            cboTexts.SelectedIndex = 0
            Dim Node As Xml.XmlNode = m_LngDefaultFile.SelectSingleNode("root/data[@name='" & m_ControlTexts.Values(cboTexts.SelectedIndex) & "']")
            txtDefaultLanguageText.Text = If(Node Is Nothing, "", Node.SelectSingleNode("value").InnerText)
        End If

    End Sub

    Private Sub cboTexts_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTexts.SelectedValueChanged
        ' The data element is matched by its name attribute, with the text name placed inside
        ' single quotes in the XPath.
        m_ActNode = m_LngFile.SelectSingleNode("root/data[@name='" & m_ControlTexts.Values(cboTexts.SelectedIndex) & "']")
        Dim bHeld As Boolean = Not m_ActNode Is Nothing
        If m_ActNode Is Nothing Then
            ' A missing text gets a new data element with a name attribute and an empty value
            ' child, appended under root. It exists only in memory until OK saves.
            Dim NewNode As Xml.XmlNode = m_LngFile.CreateElement("data")
            Dim nameAttribute As Xml.XmlAttribute = m_LngFile.CreateAttribute("name")
            nameAttribute.Value = m_ControlTexts.Values(cboTexts.SelectedIndex)
            NewNode.Attributes.Append(nameAttribute)
            Dim newValueNode As Xml.XmlNode = m_LngFile.CreateElement("value")
            NewNode.AppendChild(newValueNode)
            m_LngFile.SelectSingleNode("root").AppendChild(NewNode)
            m_ActNode = m_LngFile.SelectSingleNode("root/data[@name='" & m_ControlTexts.Values(cboTexts.SelectedIndex) & "']")
        End If
        ' Setting txtNewText.Text raises TextChanged, so the shown text is written into the node
        ' even if the user types nothing. An entry already in the document shows its text there,
        ' edits not yet saved included. A new one takes its text from the dialog's own translator
        ' for the dialog's own file, and from the module's shared one for other files.
        If bHeld Then
            txtNewText.Text = m_ActNode.SelectSingleNode("value").InnerText
        ElseIf m_sResourceFilenameWithoutPath = "TranslatorLanguage" Then
            txtNewText.Text = m_cTranslator.GetText(m_ControlTexts.Values(cboTexts.SelectedIndex))
        Else
            txtNewText.Text = GetText(m_ControlTexts.Values(cboTexts.SelectedIndex))
        End If

        Dim Node As Xml.XmlNode = m_LngDefaultFile.SelectSingleNode("root/data[@name='" & m_ControlTexts.Values(cboTexts.SelectedIndex) & "']")
        txtDefaultLanguageText.Text = If(Node Is Nothing, "", Node.SelectSingleNode("value").InnerText)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The whole culture document is written. This includes elements created for entries that
        ' were only viewed, since showing them already wrote their text. Cancel drops all
        ' in-memory changes.
        m_LngFile.Save(p_GetRessourceFileName())
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub txtNewText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNewText.TextChanged
        ' This guards against TextChanged firing before any entry has been selected.
        If Not m_ActNode Is Nothing Then
            m_ActNode.SelectSingleNode("value").InnerText = txtNewText.Text
        End If
    End Sub

    Private Function p_GetRessourceFileName() As String
        ' For the culture "en", this path is the same as the default file's, so OK overwrites the
        ' neutral resx. With folder C:\r, file frmMain and culture de-DE, the result is
        ' C:\r\frmMain.de.resx.
        If My.Application.UICulture.Name = "en" Then
            Return System.IO.Path.Combine(m_sRessourePath, m_sResourceFilenameWithoutPath & ".resx")
        Else
            Return System.IO.Path.Combine(m_sRessourePath, m_sResourceFilenameWithoutPath) & "." & My.Application.UICulture.TwoLetterISOLanguageName & ".resx"
        End If
    End Function

    Private Function p_GetDefaultRessourceFileName() As String
        Return System.IO.Path.Combine(m_sRessourePath, m_sResourceFilenameWithoutPath & ".resx")
    End Function

    Public Sub Translate() Implements ITranslate.Translate
        Call p_TranslateTextProperty(lblPropertyName, "TEXT_TEXTTYP")
        Call p_TranslateTextProperty(lblDefaultTXT, "TEXT_DEFAULTTEXT")
        Call p_TranslateTextProperty(lblContent, "TEXT_CONTENT")
        Call p_TranslateTextProperty(Button1, "TEXT_OK")
        Call p_TranslateTextProperty(Button2, "TEXT_CANCEL")
    End Sub

    ''' <summary>
    ''' VB copies a property passed ByRef back after the call, so the text found for the control's
    ''' "Name.Text" key becomes its Text.
    ''' </summary>
    Private Sub p_TranslateTextProperty(ByVal c As Control, ByVal TextName As String)
        Call SetTextFromResource(c.Text, c, TextName, m_cTranslator)
    End Sub
End Class
