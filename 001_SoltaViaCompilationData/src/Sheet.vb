Imports System.Xml.Serialization
Imports System.Collections.Generic

''' <summary>
''' An item placed on a Sheet. XmlInclude lets a sheet's Items hold ImageItem and ClipartItem
''' objects and load them back through xsi:type.
''' </summary>
<Serializable()> _
<XmlInclude(GetType(ImageItem))> _
<XmlInclude(GetType(ClipartItem))> _
Public Class SheetItem

End Class

''' <summary>
''' One page of a compilation: its Background and the items placed on it.
''' </summary>
<Serializable()> _
Public Class Sheet
    Inherits CompilationItem

#Region "Fields"
    Private _Background As Background = New Background()

    Private m_Items As New List(Of SheetItem)
#End Region

#Region "Properties"
    ''' <summary>
    ''' Serialized through Background's own WriteXml and ReadXml.
    ''' </summary>
    Public Property Background() As Background
        Get
            Return _Background
        End Get
        Set(ByVal value As Background)
            _Background = value
        End Set
    End Property

    ''' <summary>
    ''' Getter only. XmlSerializer adds loaded items to this existing list.
    ''' </summary>
    Public ReadOnly Property Items() As List(Of SheetItem)
        Get
            Return m_Items
        End Get
    End Property
#End Region

End Class
