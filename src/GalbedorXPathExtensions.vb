' Provides a custom XsltContext for XPath that resolves two extension functions, format and lang,
' under one fixed namespace, plus unprefixed variables of those names. ResolveFunction returns a
' GWJXPathExtensionFunctions carrying the function name, and Invoke dispatches on that name during
' evaluation. ResolveVariable returns a GWJXPathExtensionVariable, whose Evaluate casts the
' context back to reach the XsltArgumentList passed to the two-argument constructor. A context
' made with the parameterless constructor has no argument list, so variables cannot be read
' through it.
Imports System.Xml.Xsl
Imports System.Xml.XPath

Public Class GWJXPathExtensionFunctions
    Implements IXsltContextFunction
    ''' <summary>
    ''' Echoes whatever argument types ResolveFunction received, not a fixed signature.
    ''' </summary>
    Private m_ArgTypes As XPathResultType()
    Private m_MinArgs As Integer
    Private m_MaxArgs As Integer
    Private m_ReturnType As XPathResultType
    Private m_FunctionName As String
    Public Sub New(ByVal MinArgs As Integer, ByVal MaxArgs As Integer, _
                  ByVal ReturnType As XPathResultType, ByVal ArgTypes() As XPathResultType, _
                  ByVal FunctionName As String)
        m_MinArgs = MinArgs
        m_MaxArgs = MaxArgs
        m_ReturnType = ReturnType
        m_ArgTypes = ArgTypes
        m_FunctionName = FunctionName
    End Sub
    Public ReadOnly Property ArgTypes() As System.Xml.XPath.XPathResultType() Implements System.Xml.Xsl.IXsltContextFunction.ArgTypes
        Get
            Return m_ArgTypes
        End Get
    End Property
    Public ReadOnly Property Maxargs() As Integer Implements System.Xml.Xsl.IXsltContextFunction.Maxargs
        Get
            Return m_MaxArgs
        End Get
    End Property
    Public ReadOnly Property Minargs() As Integer Implements System.Xml.Xsl.IXsltContextFunction.Minargs
        Get
            Return m_MinArgs
        End Get
    End Property
    Public ReadOnly Property ReturnType() As System.Xml.XPath.XPathResultType Implements System.Xml.Xsl.IXsltContextFunction.ReturnType
        Get
            Return m_ReturnType
        End Get
    End Property
    Public Function Invoke(ByVal Context As System.Xml.Xsl.XsltContext, ByVal Args() As Object, ByVal DocContext As System.Xml.XPath.XPathNavigator) As Object Implements System.Xml.Xsl.IXsltContextFunction.Invoke
        ' Unknown names return Nothing. For format, Args(1) always exists because ResolveFunction
        ' fixes both minimum and maximum arguments at 2.
        Select Case m_FunctionName
            Case "format"
                Return Format(Args(0), Args(1).ToString)
            Case "lang"
                Return Language(Args(0))
            Case Else
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' A node-set argument is reduced to the text of its first node, through late-bound calls on
    ''' Object. Non-numeric text, or an empty format string, comes back unchanged. Otherwise the
    ''' text passes through Testdezimal, is converted by Val and is formatted as a Double.
    ''' </summary>
    Private Function Format(ByVal valueObject As Object, ByVal formatString As String) As String
        Dim value As String
        If TypeOf valueObject Is System.Xml.XPath.XPathNodeIterator Then
            valueObject.MoveNext()
            value = valueObject.Current.ToString
        Else
            value = valueObject.ToString
        End If
        If IsNumeric(value) And Not formatString.Equals("") Then
            value = Val(Testdezimal(value)).ToString(formatString)
        End If
        Return value
    End Function
    ''' <summary>
    ''' Uses the same first-node reduction as Format, then looks the text up as a key through
    ''' lang.getText.
    ''' </summary>
    Private Function Language(ByVal valueObject As Object) As String
        Dim value As String
        If TypeOf valueObject Is System.Xml.XPath.XPathNodeIterator Then
            valueObject.MoveNext()
            value = valueObject.Current.ToString
        Else
            value = valueObject.ToString
        End If
        Return lang.getText(value)
    End Function
End Class

''' <summary>
''' Reads an XSLT parameter from the context's argument list. Evaluate needs a GALBEDORXsltContext;
''' any other context fails the cast.
''' </summary>
Public Class GWJXPathExtensionVariable
    Implements IXsltContextVariable
    ''' <summary>
    ''' m_Prefix goes into GetParam as its namespace argument. ResolveVariable only creates
    ''' instances whose prefix is empty.
    ''' </summary>
    Private m_Prefix As String
    Private m_VarName As String
    Public Sub New(ByVal Prefix As String, ByVal VarName As String)
        m_Prefix = Prefix
        m_VarName = VarName
    End Sub
    Public Function Evaluate(ByVal Context As System.Xml.Xsl.XsltContext) As Object Implements System.Xml.Xsl.IXsltContextVariable.Evaluate
        Dim xsltContextExt As GALBEDORXsltContext = CType(Context, GALBEDORXsltContext)
        Dim argList As XsltArgumentList = xsltContextExt.ArgList
        Return argList.GetParam(m_VarName, m_Prefix)
    End Function
    Public ReadOnly Property IsLocal() As Boolean Implements System.Xml.Xsl.IXsltContextVariable.IsLocal
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property IsParam() As Boolean Implements System.Xml.Xsl.IXsltContextVariable.IsParam
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property VariableType() As System.Xml.XPath.XPathResultType Implements System.Xml.Xsl.IXsltContextVariable.VariableType
        Get
            Return XPathResultType.Any
        End Get
    End Property
End Class

Class GALBEDORXsltContext
    Inherits XsltContext
    ''' <summary>
    ''' The namespace a prefix must map to for format and lang to resolve.
    ''' </summary>
    Private Const ExtensionsNamespaceUri As String = "http://galbedorXpathExtensions"
    Private m_ArgList As XsltArgumentList
    ''' <summary>
    ''' Leaves m_ArgList as Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal NT As System.Xml.NameTable, ByVal Args As System.Xml.Xsl.XsltArgumentList)
        MyBase.New(NT)
        m_ArgList = Args
    End Sub

    ''' <summary>
    ''' Returns 0 for every pair of documents, so all documents count as the same in ordering.
    ''' </summary>
    Public Overrides Function CompareDocument(ByVal BaseUri As String, ByVal NextBaseUri As String) As Integer
        Return 0
    End Function
    Public Overrides Function PreserveWhitespace(ByVal Node As System.Xml.XPath.XPathNavigator) As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Both functions return strings and take exactly 2 and 1 arguments. Any other name or
    ''' namespace gives Nothing.
    ''' </summary>
    Public Overrides Function ResolveFunction(ByVal Prefix As String, ByVal Name As String, ByVal ArgTypes() As System.Xml.XPath.XPathResultType) As System.Xml.Xsl.IXsltContextFunction
        If Me.LookupNamespace(Prefix) = ExtensionsNamespaceUri Then
            Select Case Name
                Case "format"
                    Return New GWJXPathExtensionFunctions(2, 2, XPathResultType.String, ArgTypes, "format")
                Case "lang"
                    Return New GWJXPathExtensionFunctions(1, 1, XPathResultType.String, ArgTypes, "lang")
                Case Else
            End Select
        End If
        Return Nothing
    End Function
    Public Overrides Function ResolveVariable(ByVal Prefix As String, ByVal Name As String) As System.Xml.Xsl.IXsltContextVariable
        ' Rejects every prefixed variable, whatever namespace the prefix maps to. Only the
        ' unprefixed names format and lang resolve; other names give Nothing.
        If Me.LookupNamespace(Prefix) = ExtensionsNamespaceUri OrElse Len(Prefix) > 0 Then
            Throw New XPathException(String.Format("Variable '{0}:{1}' is not defined.", Prefix, Name))
        End If
        Select Case Name
            Case "format"
                Return New GWJXPathExtensionVariable(Prefix, Name)
            Case "lang"
                Return New GWJXPathExtensionVariable(Prefix, Name)
            Case Else
        End Select
        Return Nothing

    End Function
    Public Overrides ReadOnly Property Whitespace() As Boolean
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property ArgList() As XsltArgumentList
        Get
            Return m_ArgList
        End Get
    End Property
End Class
