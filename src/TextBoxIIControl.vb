' Provides two ASP.NET user controls for a single-line text field. TextBoxIIControl shows the
' field when data is entered, and TextBoxIIDef edits the field's definition: size, maximum length,
' CSS style and regular expression. Both pass settings and values as XML strings. Each method
' parses the string into its own XmlDocument with the resolver turned off, then reads or writes
' elements it finds with "//Name" XPath queries. SetConfig clears the text box, so it must run
' before SetValue. The definition editor sends its XML onward by storing it in an ImageButton's
' CommandArgument.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports DNNContentBuilder
Imports DNNContentBuilder.Attributes

''' <summary>
''' The attribute pairs this field control with TextSearchControl from
''' UserControls.SearchFieldControls.
''' </summary>
<FormEngineSearchControl(GetType(UserControls.SearchFieldControls.TextSearchControl))> Public Class TextBoxIIControl

    Inherits UserControls.FieldControls.BaseFieldControl
    Implements IFormlet

    Public Const resource = "~/DesktopModules/DNNContentBuilder/App_LocalResources/TextBoxIIControl"

    ' DECLARATIONS

    ' Protected Objects
    Protected xmlDoc As New XmlDocument


    ' Specific Object Declarations
    Protected WithEvents tbClass As Literal
    ' Private fields
    Private isValidProperty As Boolean = True
    ''' <summary>
    ''' The validator keeps its markup settings unless SetConfig finds a non-empty RegExp element.
    ''' </summary>
    Protected WithEvents regexValidator As System.Web.UI.WebControls.RegularExpressionValidator

    ' Hidden / Special Object Declarations
    Protected WithEvents txtText As TextBox

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer. 
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' Fills a value template and returns it. For example,
    ''' "&lt;F&gt;&lt;SystemType/&gt;&lt;Value/&gt;&lt;/F&gt;" with the text "abc" gives
    ''' "&lt;F&gt;&lt;SystemType&gt;String&lt;/SystemType&gt;&lt;Value&gt;abc&lt;/Value&gt;&lt;/F&gt;".
    ''' Both elements must exist, because SelectSingleNode returns Nothing when no node matches.
    ''' </summary>
    Public Function GetValue(ByVal XML As String) As String Implements IFormlet.GetValue
        Dim doc As New XmlDocument
        ' Set to Nothing so that parsing the XML never fetches DTDs or other external resources.
        doc.XmlResolver = Nothing
        doc.LoadXml(XML)

        Dim currentNode As XmlNode = doc.SelectSingleNode("//SystemType")
        currentNode.InnerText = "String"

        currentNode = doc.SelectSingleNode("//Value")
        ' Each read marks the field valid, and IsValid reports this flag.
        isValidProperty = True
        ' Setting InnerText escapes markup, so a typed "<" or "&" is stored as an entity.
        currentNode.InnerText = txtText.Text

        Return doc.InnerXml

    End Function

    Public ReadOnly Property IsValid() As Boolean
        Get
            Return isValidProperty
        End Get
    End Property

    Public Sub SetConfig(ByVal XML As String) Implements IFormlet.SetConfig

        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing
        doc.LoadXml(XML)

        Dim currentNode As XmlNode = doc.SelectSingleNode("//Size")
        ' An empty Size gives 10 columns, and "25" gives 25. A non-numeric value makes Int32.Parse
        ' throw FormatException.
        If currentNode.InnerText <> "" Then
            txtText.Columns = Int32.Parse(currentNode.InnerText)
        Else
            txtText.Columns = 10
        End If

        currentNode = doc.SelectSingleNode("//MaxLength")
        ' An empty MaxLength leaves the TextBox's existing limit in place.
        If currentNode.InnerText <> "" Then
            txtText.MaxLength = Int32.Parse(currentNode.InnerText)
        End If

        currentNode = doc.SelectSingleNode("//Style")
        If currentNode.InnerText <> "" Then
            ' The style text becomes the body of the textBoxIIClass rule in the tbClass literal.
            ' For example, "color:red" gives "<style>.textBoxIIClass {color:red}</style>". Each
            ' "<" is replaced by the CSS escape "\3C ", so the literal contains no raw "<" from
            ' the style.
            tbClass.Text = "<style>.textBoxIIClass {" & currentNode.InnerText.Replace("<", "\3C ") & "}</style>"
            txtText.CssClass = "textBoxIIClass"
        End If


        currentNode = doc.SelectSingleNode("//RegExp")
        Dim RegExp As String = currentNode.InnerText
        ' The error message is an image tag whose alt text is the localized ERR_INVALID_FORM_DATA
        ' string.
        If RegExp IsNot Nothing AndAlso RegExp.Length > 0 Then
            regexValidator.ErrorMessage = String.Format("<image src='{0}' border=0 alt='{1}'/>", Me.Page.ResolveUrl("~/DesktopModules/DNNContentBuilder/images/icon_erro.gif"), ResourceEngine.GetString("ERR_INVALID_FORM_DATA"))
            regexValidator.ValidationExpression = RegExp
            regexValidator.Enabled = True
        End If

        ' Reset to blank
        txtText.Text = String.Empty

    End Sub

    ''' <summary>
    ''' Copies the stored Value text into the box. SetConfig blanks the box, so this call must come
    ''' after it.
    ''' </summary>
    Public Sub SetValue(ByVal XML As String) Implements IFormlet.SetValue

        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing
        doc.LoadXml(XML)

        Dim currentNode As XmlNode = doc.SelectSingleNode("//Value")
        txtText.Text = currentNode.InnerText

    End Sub

End Class


''' <summary>
''' Edits the definition of a TextBoxIIControl field, loading and saving the Style, MaxLength, Size
''' and RegExp elements.
''' </summary>
Public Class TextBoxIIDef
    Inherits System.Web.UI.UserControl
    Implements IFormletDef

    Public Const resource = "~/DesktopModules/DNNContentBuilder/App_LocalResources/TextBoxIIDef"

    ' DECLARATIONS

    ' Protected Objects
    Protected xmlDoc As New XmlDocument

    ' Specific Object Declarations

    ' Hidden / Special Object Declarations
    Protected WithEvents txtMaxLength As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtRegExp As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtStyle As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSize As System.Web.UI.WebControls.TextBox

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer. 
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Returns nothing. It writes the four text boxes into the given XML and passes the whole
    ''' document on through an ImageButton.
    ''' </summary>
    Public Sub GetXml(ByVal XML As String) Implements IFormletDef.GetXml

        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing

        doc.LoadXml(XML)

        Dim currentNode As XmlNode = doc.SelectSingleNode("//Style")
        currentNode.InnerText = txtStyle.Text

        currentNode = doc.SelectSingleNode("//MaxLength")
        currentNode.InnerText = txtMaxLength.Text

        currentNode = doc.SelectSingleNode("//Size")
        currentNode.InnerText = txtSize.Text

        currentNode = doc.SelectSingleNode("//RegExp")
        currentNode.InnerText = txtRegExp.Text


        currentNode = doc.SelectSingleNode("//UniqueId")
        ' UniqueId holds the ID of the button that will carry the edited definition.
        Dim btn As ImageButton = CType(Page.FindControl(currentNode.InnerText), ImageButton)

        ' OuterXml keeps every other element of the incoming definition unchanged.
        btn.CommandArgument = doc.OuterXml

    End Sub

    ''' <summary>
    ''' Loads a definition into the editor. If the definition has no MaxLength element, the default
    ''' template is used instead.
    ''' </summary>
    Public Sub SetXml(ByVal parXML As String) Implements IFormletDef.SetXml

        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing

        doc.LoadXml(parXML)

        Dim currentNode As XmlNode = doc.SelectSingleNode("//MaxLength")

        ' xmlDoc is a field reused across calls, and each LoadXml replaces its content.
        xmlDoc.XmlResolver = Nothing
        If currentNode Is Nothing Then
            ' The template's whole markup, root element included, replaces the content of
            ' ExtendedProperties. MapPath resolves this relative path against the current request.
            currentNode = doc.SelectSingleNode("//ExtendedProperties")

            Dim docNew As New XmlDocument()
            docNew.Load(HttpContext.Current.Server.MapPath("DesktopModules\DNNContentBuilder\UserControls\FieldControls\TextBoxII\TextBoxIIDef.xml"))

            currentNode.InnerXml = docNew.InnerXml
            ' Reloading from the patched document means both branches leave xmlDoc holding a
            ' complete definition.
            xmlDoc.LoadXml(doc.OuterXml)
        Else
            xmlDoc.LoadXml(parXML)

        End If

        currentNode = xmlDoc.SelectSingleNode("//Style")
        Me.txtStyle.Text = currentNode.InnerText

        currentNode = xmlDoc.SelectSingleNode("//MaxLength")
        Me.txtMaxLength.Text = currentNode.InnerText

        currentNode = xmlDoc.SelectSingleNode("//Size")
        Me.txtSize.Text = currentNode.InnerText

        currentNode = xmlDoc.SelectSingleNode("//RegExp")
        Me.txtRegExp.Text = currentNode.InnerText


        ' This button is found through the ID stored in Session("lastButton"), not through
        ' UniqueId as in GetXml. It receives the loaded definition, so a new field starts out
        ' carrying the template defaults.
        Dim btn As ImageButton = CType(Page.FindControl(CType(Session("lastButton"), String)), ImageButton)
        btn.CommandArgument = xmlDoc.OuterXml


    End Sub

End Class
