' Defines the root object that CompilationDocument serializes: a project with a version attribute
' defaulting to "2.0" and a list of items, where XmlInclude allows Sheet entries in that list.
Imports System.Drawing
Imports System.Xml.Serialization
Imports System.Collections.Generic

<Serializable()> _
<XmlInclude(GetType(Sheet))> _
Public Class CompilationItem

    <XmlAttribute("Id")> _
    Public Property Id() As String

    Public Property Size() As SizeF

    Public Property ResolutionX() As Integer

    Public Property ResolutionY() As Integer

End Class

<Serializable()> _
Public Class CompilationProject

    <XmlAttribute("version")> _
    Public Property CompilerVersion() As String = "2.0"

    Public Property ApplicationVersion() As String

    Public ReadOnly Property Items() As List(Of CompilationItem)
        Get
            Return m_Items
        End Get
    End Property

    Private m_Items As New List(Of CompilationItem)

End Class
