''' <summary>
''' A form translated by Se.Language from ExampleTexts: -lng:de shows German, -lng:eng English, and
''' with -editlng:yes Ctrl+Shift+left click on a text opens the edit dialog.
''' </summary>
Module Program
    ''' <summary>
    ''' Initialize runs with the texts name and the command line before MainForm is built, because
    ''' the form's constructor already calls AddForm and Translate.
    ''' </summary>
    Sub Main()
        Initialize("ExampleTexts", My.Application.CommandLineArgs)
        Application.Run(New MainForm)
    End Sub
End Module

Public Class MainForm
    Inherits Form
    Implements ITranslate

    Private ReadOnly lblGreeting As New Label With {.Name = "lblGreeting", .Location = New Point(20, 20), .AutoSize = True}
    Private ReadOnly lblUser As New Label With {.Name = "lblUser", .Location = New Point(20, 50), .AutoSize = True}
    ''' <summary>
    ''' lblHint, lblFooter and btnClose carry text keys in Tag and are set through TranslateFromTags
    ''' in Translate. The footer joins two keys with "|". lblGreeting and lblUser have no Tag and
    ''' are set by name instead.
    ''' </summary>
    Private ReadOnly lblHint As New Label With {.Name = "lblHint", .Location = New Point(20, 80), .AutoSize = True, .Tag = "TXT_HINT"}
    Private ReadOnly lblFooter As New Label With {.Name = "lblFooter", .Location = New Point(20, 110), .AutoSize = True, .Tag = "TXT_TITLE|TXT_VERSION"}
    Private WithEvents btnClose As New Button With {.Name = "btnClose", .Location = New Point(20, 140), .AutoSize = True, .Tag = "TXT_CLOSE"}

    Public Sub New()
        Tag = "TXT_TITLE"
        ClientSize = New Size(420, 190)
        Controls.AddRange({lblGreeting, lblUser, lblHint, lblFooter, btnClose})
        ' The form is registered with AddForm first, and then its texts are filled in once during
        ' construction.
        AddForm(Me)
        Translate()
    End Sub

    Public Sub Translate() Implements ITranslate.Translate
        SetTextFromResource(lblGreeting.Text, lblGreeting, "TXT_GREETING", Nothing)
        SetTextFromResource(lblUser.Text, lblUser, "TXT_USER", Nothing, "Text", ":")
        ' The form itself has Tag TXT_TITLE, so passing Me covers the window caption as well as
        ' the tagged controls.
        TranslateFromTags(Me)
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
