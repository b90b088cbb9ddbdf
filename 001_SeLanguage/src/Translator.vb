' Resolves display texts by name, either from compiled resources through a ResourceManager or, in
' edit mode, from .resx XML files read from disk. Initialize must run first, because it fixes the
' folder, picks the resource base name and loads the neutral .resx. GetText records which text
' name each control key shows, and AddForm hooks Click on nested controls. In edit mode a
' Ctrl+Shift+left click then hands the folder, the file name and that key map to
' EditLanguageResource. m_LngFile is set only by an edit-mode lookup, so Save relies on one having
' happened.
Imports System.Xml
Imports System.Reflection
Imports System.Resources
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms

Public Interface ITranslate
  Sub Translate()
End Interface

Public Class Translator
  ''' <summary>
  ''' Maps a control's text key to the text name it shows; the first name stored for a key is kept.
  ''' </summary>
  Private m_TextKeys As New Dictionary(Of String, String)
  ''' <summary>
  ''' The language-specific .resx, loaded again from disk on every edit-mode lookup.
  ''' </summary>
  Private m_LngFile As XmlDocument
  Private m_LngDefaultFile As New XmlDocument
  Private m_sResourePath As String
  Private m_ResourceMan As ResourceManager
  Private m_bEditMode As Boolean
  Private m_sResourceFileNameWithoutPath As String

  Public Sub Initialize(ByVal sResourceFileNameWithoutPath As String, Optional ByVal sResourcePath As String = "")
    m_sResourceFileNameWithoutPath = sResourceFileNameWithoutPath
    If sResourcePath <> "" Then
      m_sResourePath = sResourcePath
    Else
      m_sResourePath = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location)
    End If
    ' Without a neutral "<name>.resx" in the chosen folder, the folder two levels above the entry
    ' assembly is used, for example bin\Debug up to the project folder, and is not checked again.
    If File.Exists(Path.Combine(m_sResourePath, m_sResourceFileNameWithoutPath & ".resx")) = False Then
      m_sResourePath = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location), "..\..\")
    End If

    ' "TranslatorLanguage" is read from this library's own assembly. Other names come from the
    ' entry assembly, first as a bare manifest name, otherwise prefixed with its name, as
    ' "App.Strings".
    If sResourceFileNameWithoutPath = "TranslatorLanguage" Then
      m_ResourceMan = New ResourceManager("Se.Language.TranslatorLanguage", System.Reflection.Assembly.GetExecutingAssembly())
    Else
      If System.Reflection.Assembly.GetEntryAssembly().GetManifestResourceNames().Contains(m_sResourceFileNameWithoutPath & ".resources") Then
        m_ResourceMan = New ResourceManager(m_sResourceFileNameWithoutPath, System.Reflection.Assembly.GetEntryAssembly)
      Else
        m_ResourceMan = New ResourceManager(System.Reflection.Assembly.GetEntryAssembly().GetName().Name & "." & m_sResourceFileNameWithoutPath, System.Reflection.Assembly.GetEntryAssembly)
      End If
    End If

    m_LngDefaultFile = New XmlDocument
    If File.Exists(p_GetDefaultRessourceFileName) = True Then
      m_LngDefaultFile.Load(p_GetDefaultRessourceFileName)
    End If
  End Sub


  Public Sub AddForm(ByVal Form As Control)
    p_AddClickHandler(Form)
  End Sub


  Public Function GetText(ByVal TextName As String, ByVal ControlsTextKey As String) As String
    ' Stored before the lookup, so the key is known even when the name is found in no file or
    ' resource.
    If m_TextKeys.ContainsKey(ControlsTextKey) = False Then
      m_TextKeys.Add(ControlsTextKey, TextName)
    End If
    Return p_sGetText(TextName)
  End Function

  Public Function GetText(ByVal TextName As String) As String
    Return p_sGetText(TextName)
  End Function


  Public Sub Save()
    m_LngFile.Save(p_GetResourceFileName)
  End Sub

  Public Property EditMode() As Boolean
    Get
      Return m_bEditMode
    End Get
    Set(ByVal Value As Boolean)
      m_bEditMode = Value
    End Set
  End Property

  Private Sub p_AddClickHandler(ByVal c As Control)
    Dim cTempCtrl As Control
    ' Recursion attaches handlers to the controls at every depth, but the control passed in gets
    ' no handler itself.
    For Each cTempCtrl In c.Controls
      If cTempCtrl.Controls.Count > 0 Then
        p_AddClickHandler(cTempCtrl)
      End If
      AddHandler cTempCtrl.Click, AddressOf p_ClickHandler
    Next
  End Sub

  Private Sub p_ClickHandler(ByVal sender As Object, ByVal e As EventArgs)
    If m_bEditMode = True Then
      Dim mouseArgs As MouseEventArgs = TryCast(e, MouseEventArgs)
      ' Clicks that carry no MouseEventArgs, such as those raised from the keyboard, are ignored.
      If mouseArgs IsNot Nothing AndAlso mouseArgs.Button = Windows.Forms.MouseButtons.Left Then
        Dim TempKey As New Microsoft.VisualBasic.Devices.Keyboard
        If TempKey.ShiftKeyDown = True And TempKey.CtrlKeyDown = True Then
          If File.Exists(p_GetResourceFileName) = True Then
            CType(sender, Control).EditLanguageResource(m_sResourePath, m_sResourceFileNameWithoutPath, m_TextKeys)
          Else
            MsgBox("Resourcefile does not exist. Please copy to appliction folder.", MsgBoxStyle.OkOnly, "Translation")
          End If
        End If
      End If
    End If
  End Sub

  Private Function p_sGetText(ByVal TextName As String) As String
    ' Refreshes m_LngFile first, so edits saved to disk show up on the next lookup.
    p_reOpenResource()

    If m_bEditMode = True Then
      Dim token As XmlNode = m_LngFile.SelectSingleNode("root/data[@name='" & TextName & "']")
      If Not token Is Nothing Then
        Return token.SelectSingleNode("value").InnerText
      Else
        ' A name missing from the language file is read from the neutral .resx instead, and a
        ' name missing from both gives the name itself, as outside edit mode.
        Dim TokenDefault As XmlNode = m_LngDefaultFile.SelectSingleNode("root/data[@name='" & TextName & "']")
        If TokenDefault Is Nothing Then Return TextName
        Return TokenDefault.SelectSingleNode("value").InnerText
      End If
    Else
      Return p_GetTextFromRessource(TextName)
    End If
  End Function

  Private Sub p_reOpenResource()
    If m_bEditMode = True Then
      m_LngFile = Nothing
      m_LngFile = New XmlDocument
      If File.Exists(p_GetResourceFileName) = True Then
        m_LngFile.Load(p_GetResourceFileName)
      End If
    End If
  End Sub


  Private Function p_GetResourceFileName() As String
    ' Culture "en" uses the neutral file; "de-DE" would give "<name>.de.resx".
    If My.Application.UICulture.Name = "en" Then
      Return Path.Combine(m_sResourePath, m_sResourceFileNameWithoutPath & ".resx")
    Else
      Return Path.Combine(m_sResourePath, m_sResourceFileNameWithoutPath) & "." & My.Application.UICulture.TwoLetterISOLanguageName & ".resx"
    End If
  End Function

  Private Function p_GetDefaultRessourceFileName() As String
    Return Path.Combine(m_sResourePath, m_sResourceFileNameWithoutPath & ".resx")
  End Function

  Private Function p_GetTextFromRessource(ByVal TextName) As String
    Dim sText As String
    sText = TextName
    Try
      ' If the lookup under the UI culture throws, it is retried with the invariant culture.
      sText = m_ResourceMan.GetString(TextName, My.Application.UICulture)
    Catch ex As Exception
      sText = m_ResourceMan.GetString(TextName, New System.Globalization.CultureInfo(""))
    End Try
    ' A name that no resource holds gives the name itself.
    If sText Is Nothing Then sText = TextName
    Return sText
  End Function

End Class
