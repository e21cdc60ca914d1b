' Answers Web API help page requests for controller, action, parameter, response and model
' documentation by looking up entries in an XML documentation file that is loaded once in the
' constructor. Each public lookup turns a reflected type, method or member into a documentation ID
' with a T:, M:, P: or F: prefix. It then selects the matching member element with XPath on the
' shared navigator and returns the trimmed text of a child tag such as summary, returns or param.
' A lookup that finds no element, or that gets a descriptor of a non-reflected kind, yields
' Nothing instead of throwing. All ID building goes through GetTypeName, which rewrites generic
' and nested type names into the documentation syntax.
Imports System.Globalization
Imports System.Reflection
Imports System.Web.Http.Controllers
Imports System.Web.Http.Description
Imports System.Xml.XPath
Imports SiMovil.Oficina.Areas.HelpPage.ModelDescriptions

Namespace Areas.HelpPage

    ''' <summary>
    ''' A custom <see cref="IDocumentationProvider"/> that reads the API documentation from an XML documentation file.
    ''' </summary>
    Public Class XmlDocumentationProvider
        Implements IDocumentationProvider, IModelDocumentationProvider

        ''' <summary>
        ''' Navigator over the whole XML file, created once in the constructor and shared by every
        ''' lookup; the member templates below are absolute paths from its root.
        ''' </summary>
        Private _documentNavigator As XPathNavigator
        Private Const TypeExpression As String = "/doc/members/member[@name='T:{0}']"
        Private Const MethodExpression As String = "/doc/members/member[@name='M:{0}']"
        Private Const PropertyExpression As String = "/doc/members/member[@name='P:{0}']"
        Private Const FieldExpression As String = "/doc/members/member[@name='F:{0}']"
        ''' <summary>
        ''' Relative path, evaluated against a method's member node rather than the document root.
        ''' </summary>
        Private Const ParameterExpression As String = "param[@name='{0}']"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="XmlDocumentationProvider"/> class.
        ''' </summary>
        ''' <param name="documentPath">The physical path to XML document.</param>
        Public Sub New(documentPath As String)
            If documentPath Is Nothing Then
                Throw New ArgumentNullException("documentPath")
            End If
            ' The whole file is parsed here, so a missing or malformed file fails when the
            ' provider is constructed, not at the first lookup.
            Dim xpath As New XPathDocument(documentPath)
            _documentNavigator = xpath.CreateNavigator
        End Sub

        Public Function GetDocumentation(controllerDescriptor As HttpControllerDescriptor) As String Implements IDocumentationProvider.GetDocumentation
            Dim typeNode As XPathNavigator = GetTypeNode(controllerDescriptor.ControllerType)
            Return GetTagValue(typeNode, "summary")
        End Function

        Public Function GetDocumentation(actionDescriptor As HttpActionDescriptor) As String Implements IDocumentationProvider.GetDocumentation
            Dim methodNode As XPathNavigator = GetMethodNode(actionDescriptor)
            Return GetTagValue(methodNode, "summary")
        End Function

        Public Function GetDocumentation(parameterDescriptor As HttpParameterDescriptor) As String Implements IDocumentationProvider.GetDocumentation
            ' Only reflection-based parameters carry a ParameterInfo and a link to their action;
            ' every other descriptor kind falls through to Nothing.
            Dim reflectedParameterDescriptor As ReflectedHttpParameterDescriptor = TryCast(parameterDescriptor, ReflectedHttpParameterDescriptor)
            If reflectedParameterDescriptor IsNot Nothing Then
                Dim methodNode As XPathNavigator = GetMethodNode(reflectedParameterDescriptor.ActionDescriptor)
                If methodNode IsNot Nothing Then
                    Dim parameterName As String = reflectedParameterDescriptor.ParameterInfo.Name
                    ' Matches the param element by the declared parameter name inside the action's
                    ' member element.
                    Dim parameterNode As XPathNavigator = methodNode.SelectSingleNode(String.Format(CultureInfo.InvariantCulture, ParameterExpression, parameterName))
                    If parameterNode IsNot Nothing Then
                        Return parameterNode.Value.Trim()
                    End If
                End If
            End If
            Return Nothing
        End Function

        Public Function GetResponseDocumentation(actionDescriptor As HttpActionDescriptor) As String Implements IDocumentationProvider.GetResponseDocumentation
            Dim methodNode As XPathNavigator = GetMethodNode(actionDescriptor)
            ' Reads the returns tag of the same method node that the action summary uses.
            Return GetTagValue(methodNode, "returns")
        End Function

        Public Function GetDocumentation(member As MemberInfo) As String Implements IModelDocumentationProvider.GetDocumentation
            ' Fields and properties share the Type.Member ID form; only the prefix chosen on the
            ' next line differs.
            Dim memberName As String = String.Format(CultureInfo.InvariantCulture, "{0}.{1}", GetTypeName(member.DeclaringType), member.Name)
            ' Any member kind other than Field is looked up as a P: property entry.
            Dim expression As String = If(member.MemberType = MemberTypes.Field, FieldExpression, PropertyExpression)
            Dim selectExpression As String = String.Format(CultureInfo.InvariantCulture, expression, memberName)
            Dim propertyNode As XPathNavigator = _documentNavigator.SelectSingleNode(selectExpression)
            Return GetTagValue(propertyNode, "summary")
        End Function

        Public Function GetDocumentation(type As Type) As String Implements IModelDocumentationProvider.GetDocumentation
            Dim typeNode As XPathNavigator = GetTypeNode(type)
            Return GetTagValue(typeNode, "summary")
        End Function

        ''' <summary>
        ''' A non-reflected action descriptor has no MethodInfo to name, so it gets Nothing.
        ''' </summary>
        Private Function GetMethodNode(actionDescriptor As HttpActionDescriptor) As XPathNavigator
            Dim reflectedActionDescriptor As ReflectedHttpActionDescriptor = TryCast(actionDescriptor, ReflectedHttpActionDescriptor)
            If reflectedActionDescriptor IsNot Nothing Then
                Dim selectExpression As String = String.Format(CultureInfo.InvariantCulture, MethodExpression, GetMemberName(reflectedActionDescriptor.MethodInfo))
                Return _documentNavigator.SelectSingleNode(selectExpression)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds the body of an M: ID; for example, Get(Integer, Integer, Boolean) becomes
        ''' Namespace.Type.Get(System.Int32,System.Int32,System.Boolean), and a method without
        ''' parameters gets no parentheses at all.
        ''' </summary>
        Private Shared Function GetMemberName(method As MethodInfo) As String
            Dim name As String = String.Format(CultureInfo.InvariantCulture, "{0}.{1}", GetTypeName(method.DeclaringType), method.Name)
            Dim parameters As ParameterInfo() = method.GetParameters()
            If parameters.Length <> 0 Then
                Dim parameterTypeNames As String() = parameters.[Select](Function(param) GetTypeName(param.ParameterType)).ToArray()
                name += String.Format(CultureInfo.InvariantCulture, "({0})", String.Join(",", parameterTypeNames))
            End If
            Return name
        End Function

        ''' <summary>
        ''' Accepts a Nothing parent so callers can pass a node lookup that failed; the trim drops
        ''' the XML indentation around the text.
        ''' </summary>
        Private Shared Function GetTagValue(parentNode As XPathNavigator, tagName As String) As String
            If parentNode IsNot Nothing Then
                Dim node As XPathNavigator = parentNode.SelectSingleNode(tagName)
                If node IsNot Nothing Then
                    Return node.Value.Trim()
                End If
            End If
            Return Nothing
        End Function

        Private Function GetTypeNode(type As Type) As XPathNavigator
            Dim typeName As String = GetTypeName(type)
            Dim selectExpression As String = String.Format(CultureInfo.InvariantCulture, TypeExpression, typeName)
            Return _documentNavigator.SelectSingleNode(selectExpression)
        End Function

        Private Shared Function GetTypeName(type As Type) As String
            Dim name As String = type.FullName
            If type.IsGenericType Then
                ' Format the generic type name to something like: GenericOuter{GenericInner}
                Dim genericType As Type = type.GetGenericTypeDefinition()
                ' For List(Of String), the definition's FullName is
                ' System.Collections.Generic.List`1 and the single argument is System.String.
                Dim genericArguments As Type() = type.GetGenericArguments()
                Dim genericTypeName As String = genericType.FullName

                ' Trim the generic parameter counts from the name
                genericTypeName = genericTypeName.Substring(0, genericTypeName.IndexOf("`"c))
                ' The recursion formats arguments that are themselves generic or nested, so
                ' List(Of String) ends up as System.Collections.Generic.List{System.String}.
                Dim argumentTypeNames As String() = genericArguments.[Select](Function(t) GetTypeName(t)).ToArray()
                name = String.Format(CultureInfo.InvariantCulture, "{0}{{{1}}}", genericTypeName, String.Join(",", argumentTypeNames))
            End If
            ' The replace runs over the whole built name, argument names included, but only when
            ' this type itself is nested.
            If type.IsNested Then
                ' Changing the nested type name from OuterType+InnerType to OuterType.InnerType to match the XML documentation syntax.
                name = name.Replace("+", ".")
            End If

            Return name
        End Function
    End Class
End Namespace
