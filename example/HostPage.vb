''' <summary>
''' Does the form engine's part for the example: loads the plug-in's two controls, hands them
''' field XML and the ImageButton that they look up, and shows what they hand back.
''' </summary>
Public Class HostPage
    Inherits Page

    Private Const Folder = "~/DesktopModules/DNNContentBuilder/UserControls/FieldControls/TextBoxII/"
    ' A new field: no options yet, and a stored value to show.
    Private Const NewField = "<Field><UniqueId>btnSave</UniqueId><SystemType /><Value>Hello</Value><ExtendedProperties /></Field>"

    Protected defHolder, fieldHolder As PlaceHolder
    Protected WithEvents btnSave As ImageButton
    Protected WithEvents btnSubmit As Button
    Protected litXml, litValid As Literal
    Private def As textboxII.TextBoxIIDef
    Private field As textboxII.TextBoxIIControl

    ' Loaded in Init, so that the controls read their posted values before Load.
    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)
        def = LoadControl(Folder & "TextBoxIIDef.ascx")
        def.ID = "def"
        defHolder.Controls.Add(def)
        field = LoadControl(Folder & "TextBoxIIControl.ascx")
        field.ID = "field"
        fieldHolder.Controls.Add(field)
        Session("lastButton") = btnSave.ID
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If Not IsPostBack Then Configure(NewField)
    End Sub

    Private Sub btnSave_Command(ByVal sender As Object, ByVal e As CommandEventArgs) Handles btnSave.Command
        def.GetXml(e.CommandArgument)
        Configure(btnSave.CommandArgument)
    End Sub

    ' Opens the editor on the field's XML, then sets up the form's field with what it completed.
    Private Sub Configure(ByVal xml As String)
        def.SetXml(xml)
        xml = btnSave.CommandArgument
        field.SetConfig(xml)
        field.SetValue(xml)
        litXml.Text = Server.HtmlEncode(xml)
    End Sub

    Private Sub btnSubmit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSubmit.Click
        litValid.Text = IsValid
        If IsValid Then
            litXml.Text = Server.HtmlEncode(field.GetValue(btnSave.CommandArgument))
            litValid.Text &= ", IsValid: " & field.IsValid
        End If
    End Sub

End Class
