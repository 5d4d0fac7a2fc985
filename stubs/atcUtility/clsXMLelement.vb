' Stand-in for atcUtility.clsXMLelement: one element of an XML text with its attributes and sub-elements.
Imports System.Xml

Namespace atcUtility
    Public Class clsXMLelement
        Private pTag As String = ""
        Private pAttributeNames As New List(Of String)
        Private pAttributeValues As New List(Of String)
        Private pSubElements As New List(Of clsXMLelement)
        Private pString As String = ""

        ''' <summary>Reads the element from its XML text; text that is not well-formed XML raises.</summary>
        Public Sub SetString(ByVal aXML As String)
            Dim lDocument As New XmlDocument
            lDocument.LoadXml(aXML)
            SetElement(lDocument.DocumentElement)
        End Sub

        Private Sub SetElement(ByVal aElement As XmlElement)
            pTag = aElement.Name.ToLower
            pString = aElement.OuterXml
            For Each lAttribute As XmlAttribute In aElement.Attributes
                pAttributeNames.Add(lAttribute.Name)
                pAttributeValues.Add(lAttribute.Value)
            Next
            For Each lNode As XmlNode In aElement.ChildNodes
                If TypeOf lNode Is XmlElement Then
                    Dim lSub As New clsXMLelement
                    lSub.SetElement(CType(lNode, XmlElement))
                    pSubElements.Add(lSub)
                End If
            Next
        End Sub

        ''' <summary>The element's name in lower case.</summary>
        Public ReadOnly Property tag() As String
            Get
                Return pTag
            End Get
        End Property

        ''' <summary>The value of an attribute, named in any case, or aDefault when it is absent.</summary>
        Public Function AttributeValue(ByVal aName As String, Optional ByVal aDefault As Object = "") As String
            For i As Integer = 0 To pAttributeNames.Count - 1
                If String.Equals(pAttributeNames(i), aName, StringComparison.OrdinalIgnoreCase) Then Return pAttributeValues(i)
            Next
            Return CStr(aDefault)
        End Function

        Public Function fetch(ByVal aName As String, Optional ByVal aDefault As Object = "") As String
            Return AttributeValue(aName, aDefault)
        End Function

        Default Public ReadOnly Property Item(ByVal aName As String, Optional ByVal aDefault As Object = "") As String
            Get
                Return AttributeValue(aName, aDefault)
            End Get
        End Property

        ''' <summary>The attribute names as written, in order.</summary>
        Public ReadOnly Property AttributeNames() As List(Of String)
            Get
                Return pAttributeNames
            End Get
        End Property

        Public ReadOnly Property subElements() As List(Of clsXMLelement)
            Get
                Return pSubElements
            End Get
        End Property

        ''' <summary>The XML text of the element with everything inside it.</summary>
        Public Function GetString() As String
            Return pString
        End Function
    End Class
End Namespace
