' Stands in for Silverlight's System.Windows.Markup, and for its XAML loader, which reads what the app's views hold.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Data
Imports System.Xml.Linq

Namespace System.Windows.Markup

    Public NotInheritable Class XmlLanguage
        Private Sub New(ietfLanguageTag As String)
            Me.IetfLanguageTag = ietfLanguageTag
        End Sub

        Public ReadOnly Property IetfLanguageTag As String

        Public Shared Function GetLanguage(ietfLanguageTag As String) As XmlLanguage
            Return New XmlLanguage(ietfLanguageTag)
        End Function
    End Class

    ' Names the property that an element's child elements go into.
    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class ContentPropertyAttribute
        Inherits Attribute

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
    End Class

    Friend Module XamlLoader
        Friend ReadOnly XamlNamespace As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"

        ' The view at "/Name.xaml" or "/Assembly;component/Name.xaml", embedded in the assembly as "Name.xaml"; Nothing when there is none.
        Friend Function Read(assembly As Assembly, address As Uri) As XElement
            Dim name = address.OriginalString.Split("?"c)(0)
            Using stream = assembly.GetManifestResourceStream(name.Substring(name.LastIndexOf("/"c) + 1))
                Return If(stream Is Nothing, Nothing, XElement.Load(stream))
            End Using
        End Function

        Friend Sub Load(component As Object, address As Uri)
            Dim view = Read(component.GetType().Assembly, address)
            If view Is Nothing Then Throw New FileNotFoundException("No view at " & address.OriginalString)
            Apply(component, view, component)
        End Sub

        ' Sets the element's attributes on the target and adds its child elements, with names registered in the root.
        Private Sub Apply(target As Object, element As XElement, root As Object)
            For Each attribute In element.Attributes().Where(Function(a) Not a.IsNamespaceDeclaration)
                If attribute.Name = XamlNamespace + "Name" Then
                    DirectCast(target, FrameworkElement).Name = attribute.Value
                    DirectCast(root, FrameworkElement).RegisterName(attribute.Value, target)
                ElseIf attribute.Name.Namespace = XNamespace.None Then
                    SetAttribute(target, attribute.Name.LocalName, attribute.Value, root)
                End If
            Next
            For Each child In element.Elements()
                Dim parts = child.Name.LocalName.Split("."c)
                If parts.Length = 2 Then
                    For Each item In child.Elements()
                        Add(target, target.GetType().GetProperty(parts(1)), Create(item, root))
                    Next
                Else
                    Dim content = target.GetType().GetCustomAttribute(Of ContentPropertyAttribute)()
                    Add(target, target.GetType().GetProperty(content.Name), Create(child, root))
                End If
            Next
        End Sub

        ' An event takes the root's method of that name; "{Binding Path[, Mode=M]}" binds; any other value is converted.
        Private Sub SetAttribute(target As Object, name As String, value As String, root As Object)
            Dim type = target.GetType()
            Dim [event] = type.GetEvent(name)
            If [event] IsNot Nothing Then
                Dim handler = root.GetType().GetMethod(value, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                [event].AddEventHandler(target, [Delegate].CreateDelegate([event].EventHandlerType, root, handler))
            ElseIf value.StartsWith("{Binding ") Then
                Dim parts = value.Substring(9).TrimEnd("}"c).Split(","c)
                Dim binding As New Binding(parts(0).Trim())
                If parts.Length > 1 Then binding.Mode = CType([Enum].Parse(GetType(BindingMode), parts(1).Split("="c)(1).Trim()), BindingMode)
                DirectCast(target, FrameworkElement).SetBinding(CType(type.GetField(name & "Property").GetValue(Nothing), DependencyProperty), binding)
            Else
                Dim [property] = type.GetProperty(name)
                [property].SetValue(target, FrameworkElement.ConvertTo(value, [property].PropertyType))
            End If
        End Sub

        ' Elements of the default namespace are controls; a "clr-namespace:" names the namespace.
        Private Function Create(element As XElement, root As Object) As Object
            Dim space = element.Name.NamespaceName
            Dim spaces = If(space.StartsWith("clr-namespace:"), {space.Substring(14).Split(";"c)(0)}, {"System.Windows.Controls", "System.Windows"})
            Dim type = spaces.Select(Function(s) GetType(XamlLoader).Assembly.GetType(s & "." & element.Name.LocalName)).First(Function(t) t IsNot Nothing)
            Dim item = Activator.CreateInstance(type)
            Apply(item, element, root)
            Return item
        End Function

        ' A list takes the item, any other property is set to it; an element placed in an element becomes its child.
        Private Sub Add(target As Object, [property] As PropertyInfo, item As Object)
            Dim list = TryCast([property].GetValue(target), IList)
            If list IsNot Nothing Then list.Add(item) Else [property].SetValue(target, item)
            Dim parent = TryCast(target, FrameworkElement)
            Dim child = TryCast(item, FrameworkElement)
            If parent Is Nothing OrElse child Is Nothing Then Return
            child.Parent = parent
            parent.Kids.Add(child)
        End Sub
    End Module

End Namespace
