' Holds the background settings for a compilation: a fill colour plus an image reference made of a
' source type, an image path or resource id, and an encrypted flag. It serializes itself through
' IXmlSerializable, so XmlSerializer calls WriteXml and ReadXml instead of reflecting over the
' properties, and GetSchema describes the same five elements. WriteXml emits the elements in a
' fixed order and drops some at their default value. ReadXml accepts them in any order, skips
' unknown or empty ones, and leaves each missing field at its initial value, so an omitted field
' reads back as its default.
Imports System.Drawing
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports SoltaVia.Compilation.Serialization

<Serializable()> _
Public Class Background
    Implements IXmlSerializable

#Region "Fields"
    Private _BackColor As Color = Color.White

    ''' <summary>
    ''' Starts as Embedded; ReadXml replaces it only when the text names a defined SourceType
    ''' member.
    ''' </summary>
    Private _SourceType As SourceType = Data.SourceType.Embedded

    ''' <summary>
    ''' Starts as an empty string, not Nothing, and a read without an ImageSource element restores
    ''' this String.Empty.
    ''' </summary>
    Private _ImageSource As String = String.Empty

    ''' <summary>
    ''' Zero stands for no resource: WriteXml omits the ResourceId element for 0, and a read that
    ''' finds none keeps this 0, so the value round-trips.
    ''' </summary>
    Private _ResourceId As Integer = 0

    Private _Crypted As Boolean = False
#End Region

#Region "Properties"
    Public Property BackColor() As Color
        Get
            Return _BackColor
        End Get
        Set(ByVal value As Color)
            _BackColor = value
        End Set
    End Property

    Public Property SourceType() As SourceType
        Get
            Return _SourceType
        End Get
        Set(ByVal value As SourceType)
            _SourceType = value
        End Set
    End Property


    Public Property ImageSource() As String
        Get
            Return _ImageSource
        End Get
        Set(ByVal value As String)
            _ImageSource = value
        End Set
    End Property

    Public Property ResourceId() As Integer
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As Integer)
            _ResourceId = value
        End Set
    End Property

    Public Property Crypted() As Boolean
        Get
            Return _Crypted
        End Get
        Set(ByVal value As Boolean)
            _Crypted = value
        End Set
    End Property
#End Region

#Region "Serialization"
    ''' <summary>
    ''' Builds a schema with one top-level Background element whose complex type is a sequence of
    ''' the five children, in the order WriteXml writes them, each declared by name as xsd:string.
    ''' </summary>
    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Dim BackColorElement As XmlSchemaElement
        Dim SourceTypeElement As XmlSchemaElement
        Dim ImageSourceElement As XmlSchemaElement
        Dim ResourceIdElement As XmlSchemaElement
        Dim CryptedElement As XmlSchemaElement

        Dim namespaceName As String = "http://www.imaging.example/schemas/Background"
        Dim schema As XmlSchema = New XmlSchema()

        schema.Namespaces.Add("xsd", "http://www.w3.org/2001/XMLSchema")
        schema.Namespaces.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")
        schema.Namespaces.Add("tns", namespaceName)
        schema.Id = "BackgroundSchema"
        schema.TargetNamespace = namespaceName

        Dim BkgElement As XmlSchemaElement = New XmlSchemaElement()
        BkgElement.Name = "Background"
        Dim backgroundType As XmlSchemaComplexType = New XmlSchemaComplexType()
        Dim backgroundSequence As XmlSchemaSequence = New XmlSchemaSequence()

        BackColorElement = New XmlSchemaElement()
        BackColorElement.Name = "BackColor"
        BackColorElement.SchemaTypeName = New XmlQualifiedName("string", "http://www.w3.org/2001/XMLSchema")
        backgroundSequence.Items.Add(BackColorElement)

        SourceTypeElement = New XmlSchemaElement()
        SourceTypeElement.Name = "SourceType"
        SourceTypeElement.SchemaTypeName = New XmlQualifiedName("string", "http://www.w3.org/2001/XMLSchema")
        backgroundSequence.Items.Add(SourceTypeElement)

        ImageSourceElement = New XmlSchemaElement()
        ImageSourceElement.Name = "ImageSource"
        ImageSourceElement.SchemaTypeName = New XmlQualifiedName("string", "http://www.w3.org/2001/XMLSchema")
        backgroundSequence.Items.Add(ImageSourceElement)

        ResourceIdElement = New XmlSchemaElement()
        ResourceIdElement.Name = "ResourceId"
        ResourceIdElement.SchemaTypeName = New XmlQualifiedName("string", "http://www.w3.org/2001/XMLSchema")
        backgroundSequence.Items.Add(ResourceIdElement)

        CryptedElement = New XmlSchemaElement()
        CryptedElement.Name = "Crypted"
        CryptedElement.SchemaTypeName = New XmlQualifiedName("string", "http://www.w3.org/2001/XMLSchema")
        backgroundSequence.Items.Add(CryptedElement)

        backgroundType.Particle = backgroundSequence
        BkgElement.SchemaType = backgroundType
        schema.Items.Add(BkgElement)

        Return schema
    End Function

    ''' <summary>
    ''' Writes only the child elements; the enclosing Background element is started and ended by the
    ''' XmlSerializer that calls this method. SourceType is written as its enum member name, which
    ''' is the form ReadXml parses back.
    ''' </summary>
    Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
        writer.WriteStartElement("BackColor")
        writer.WriteString(XmlCustomFormatter.FromColor(BackColor))
        writer.WriteEndElement()

        writer.WriteStartElement("SourceType")
        writer.WriteString(SourceType.ToString)
        writer.WriteEndElement()

        ' Only Nothing is skipped; an empty string still writes an ImageSource element with no
        ' text, and reading that back yields String.Empty whether the element comes out empty or
        ' with an empty body.
        If Not ImageSource Is Nothing Then
            writer.WriteStartElement("ImageSource")
            writer.WriteValue(ImageSource)
            writer.WriteEndElement()
        End If

        If ResourceId <> 0 Then
            writer.WriteStartElement("ResourceId")
            writer.WriteValue(ResourceId)
            writer.WriteEndElement()
        End If

        writer.WriteStartElement("Crypted")
        writer.WriteValue(Crypted)
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Expects the reader on the Background start element: ReadStartElement consumes it, each loop
    ''' pass handles one child, and the final ReadEndElement consumes the closing tag, leaving the
    ''' reader just past this object.
    ''' </summary>
    Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        reader.ReadStartElement()
        reader.MoveToContent()

        While reader.IsStartElement
            ' An empty child such as <Crypted /> has no content to parse, so it is stepped over
            ' and the field keeps its current value.
            If reader.IsEmptyElement Then
                reader.Read()
            Else
                Select Case reader.Name
                    Case "BackColor"
                        reader.ReadStartElement()
                        BackColor = XmlCustomFormatter.ToColor(reader.ReadContentAsString)
                        reader.ReadEndElement()
                    Case "SourceType"
                        reader.ReadStartElement()
                        Dim type As String = reader.ReadContentAsString
                        ' Empty or unknown text is ignored rather than throwing; Enum.IsDefined
                        ' with a string matches member names case-sensitively, so a numeric text
                        ' such as "1" or a differently cased name leaves SourceType unchanged.
                        If Not String.IsNullOrEmpty(type) Then
                            If System.Enum.IsDefined(GetType(SourceType), type) Then
                                Me.SourceType = CType([Enum].Parse(GetType(SourceType), type), SourceType)
                            End If
                        End If

                        reader.ReadEndElement()
                    Case "ImageSource"
                        reader.ReadStartElement()
                        ImageSource = reader.ReadContentAsString()
                        reader.ReadEndElement()
                    Case "ResourceId"
                        reader.ReadStartElement()
                        ResourceId = reader.ReadContentAsInt()
                        reader.ReadEndElement()
                    Case "Crypted"
                        reader.ReadStartElement()
                        Crypted = reader.ReadContentAsBoolean()
                        reader.ReadEndElement()
                    ' Skip passes over an unrecognized element together with its children.
                    Case Else
                        reader.Skip()
                End Select
            End If
        End While

        reader.ReadEndElement()
    End Sub

#End Region
End Class
