' Stands in for the form engine that hosts the plug-in: only the types and members that the
' plug-in uses, so that it builds and runs without the engine.

''' <summary>A field control on a form.</summary>
Public Interface IFormlet
    Function GetValue(ByVal XML As String) As String
    Sub SetConfig(ByVal XML As String)
    Sub SetValue(ByVal XML As String)
End Interface

''' <summary>The editor of a field's options.</summary>
Public Interface IFormletDef
    Sub GetXml(ByVal XML As String)
    Sub SetXml(ByVal parXML As String)
End Interface

''' <summary>Looks texts up in the resource file Strings.restext.</summary>
Public Class ResourceEngine
    Private Shared ReadOnly strings As New Resources.ResourceManager("DNNContentBuilder.Strings", GetType(ResourceEngine).Assembly)

    Public Shared Function GetString(ByVal key As String) As String
        Return strings.GetString(key)
    End Function
End Class

Namespace Attributes
    ''' <summary>Names the control that searches on a field of the marked type.</summary>
    <AttributeUsage(AttributeTargets.Class)> Public Class FormEngineSearchControlAttribute
        Inherits Attribute

        Public ReadOnly SearchControl As Type

        Public Sub New(ByVal searchControl As Type)
            Me.SearchControl = searchControl
        End Sub
    End Class
End Namespace

Namespace UserControls.FieldControls
    Public Class BaseFieldControl
        Inherits System.Web.UI.UserControl
    End Class
End Namespace

Namespace UserControls.SearchFieldControls
    Public Class TextSearchControl
        Inherits System.Web.UI.UserControl
    End Class
End Namespace
