''' <summary>
''' The plug-in's jobs, done as a user does them on the example site, which example/serve
''' serves on 127.0.0.1:8077. Each test starts from a new visit of the page.
''' </summary>
Public Class JobTests
    Private Const Url = "http://127.0.0.1:8077/Default.aspx"
    Private ReadOnly client As New HttpClient()
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test begins with its own GET of the
    ''' page. Post then replaces this text, and Inputs reads the latest response, so its hidden
    ''' state fields go back with the next post.
    ''' </summary>
    Private page As String = client.GetStringAsync(Url).Result

    ' The values that a browser would post: every input but the buttons.
    Private Function Inputs() As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        For Each tag As Match In Regex.Matches(page, "<input[^>]*>")
            ' The attribute must follow a space and sit in double quotes. An attribute that is
            ' missing or written another way yields an empty string, because a failed match's
            ' group value is empty.
            Dim attr = Function(name As String) Net.WebUtility.HtmlDecode(Regex.Match(tag.Value, " " & name & "=""([^""]*)""").Groups(1).Value)
            ' Buttons are left out so that Post adds only the button being clicked, and only that
            ' click is raised.
            If attr("type") <> "submit" AndAlso attr("type") <> "image" Then form(attr("name")) = attr("value")
        Next
        Return form
    End Function

    Private Sub Post(ParamArray changes() As String)
        Dim form = Inputs()
        ' The changes come in name/value pairs, such as ("def$txtSize", "30"). An odd count throws
        ' when it reads changes(i + 1).
        For i = 0 To changes.Length - 1 Step 2
            form(changes(i)) = changes(i + 1)
        Next
        page = client.PostAsync(Url, New FormUrlEncodedContent(form)).Result.Content.ReadAsStringAsync().Result
    End Sub

    Private Sub Save(ByVal size As String, ByVal maxLength As String, ByVal style As String, ByVal pattern As String)
        ' An image button posts its click coordinates as btnSave.x and btnSave.y, and ASP.NET
        ' reads this as a click on btnSave.
        Post("def$txtSize", size, "def$txtMaxLength", maxLength, "def$txtStyle", style, "def$txtRegExp", pattern, "btnSave.x", "1", "btnSave.y", "1")
    End Sub

    Private Sub Submit(ByVal text As String)
        Post("field$txtText", text, "btnSubmit", "Submit")
    End Sub

    ' The field XML that the page shows.
    Private Function Xml() As String
        ' "." does not match a line break, so the XML has to stay on one line inside the pre. If
        ' there is no match, the result is empty.
        Return Net.WebUtility.HtmlDecode(Regex.Match(page, "<pre>(.*)</pre>").Groups(1).Value)
    End Function

    <Fact> Public Sub NewFieldGetsTheDefaults()
        Assert.Contains("<ExtendedProperties><TextBoxII><Size>20</Size><MaxLength /><Style /><RegExp /></TextBoxII>", Xml())
        Assert.Equal("20", Inputs()("def$txtSize"))
    End Sub

    <Fact> Public Sub SavedFieldReopensWithItsOptions()
        Save("30", "5", "color:red", "[a-z]+")
        Dim boxes = Inputs()
        Assert.Equal({"30", "5", "color:red", "[a-z]+"}, {boxes("def$txtSize"), boxes("def$txtMaxLength"), boxes("def$txtStyle"), boxes("def$txtRegExp")})
    End Sub

    <Fact> Public Sub SavingWritesTheOptionsIntoTheXml()
        Save("30", "5", "color:red", "[a-z]+")
        Assert.Contains("<Size>30</Size><MaxLength>5</MaxLength><Style>color:red</Style><RegExp>[a-z]+</RegExp>", Xml())
    End Sub

    <Fact> Public Sub FormFieldTakesTheOptions()
        Save("30", "5", "color:red;/*</style>*/", "")
        ' The "<" of "</style>" is expected escaped as \3C, so the style text can't close the
        ' style element early.
        Assert.Contains("<style>.textBoxIIClass {color:red;/*\3C /style>*/}</style>", page)
        Assert.Matches("<input type=""text"" value=""Hello"" size=""30"" maxlength=""5"" name=""field\$txtText"" id=""field_txtText"" class=""textBoxIIClass"" />", page)
    End Sub

    <Fact> Public Sub PatternRefusesAValueThatDoesNotMatch()
        Save("30", "5", "", "[a-z]+")
        Submit("abc1")
        Assert.Contains("alt='The value entered is not valid.'", page)
        Assert.Contains("Valid: False", page)
    End Sub

    <Fact> Public Sub StoredValueIsShown()
        Assert.Equal("Hello", Inputs()("field$txtText"))
    End Sub

    <Fact> Public Sub TypedValueIsCollected()
        Save("30", "5", "", "[a-z]+")
        Submit("abc")
        Assert.Contains("<SystemType>String</SystemType><Value>abc</Value>", Xml())
        Assert.Contains("Valid: True, IsValid: True", page)
    End Sub

    <Fact> Public Sub SearchesUseTextSearchControl()
        ' If the attribute is absent, search is Nothing and the next line throws instead of
        ' failing the assertion.
        Dim search As DNNContentBuilder.Attributes.FormEngineSearchControlAttribute = Attribute.GetCustomAttribute(GetType(textboxII.TextBoxIIControl), GetType(DNNContentBuilder.Attributes.FormEngineSearchControlAttribute))
        Assert.Equal(GetType(DNNContentBuilder.UserControls.SearchFieldControls.TextSearchControl), search.SearchControl)
    End Sub

    ' Empty options: ten columns, no maximum length, no style and no check; and since the
    ' saved XML now has a MaxLength node, the defaults don't come back.
    <Fact> Public Sub EmptyOptionsLeaveAPlainField()
        Save("", "", "", "")
        Assert.Contains("<input type=""text"" value=""Hello"" size=""10"" name=""field$txtText"" id=""field_txtText"" />", page)
        Assert.Equal("", Inputs()("def$txtSize"))
        ' With an empty pattern there is no check, so "abc1" passes here, though it is refused in
        ' PatternRefusesAValueThatDoesNotMatch.
        Submit("abc1")
        Assert.Contains("Valid: True", page)
    End Sub

End Class
