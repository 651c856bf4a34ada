' Holds the effect settings that an image item can carry. Frame and Mask reference an image by
' source type, resource id, path and encrypted flag, and Frame adds a size and container bounds;
' Fade pairs a fade type with points and a GDI+ Blend. These three are plain property holders.
' DropShadowBitmapEffect writes and reads its own XML: colour, direction, distance, opacity and
' softness as child elements, read back in any order, with unknown or empty children skipped and
' initial values kept for anything missing.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.Drawing
Imports SoltaVia.Compilation.Serialization
Imports System.Drawing.Drawing2D

Public Class Frame

#Region "Fields"
    ''' <summary>
    ''' The image reference starts as Embedded with resource id 0, an empty path and no encryption,
    ''' the same starting values used by Background and ClipartItem.
    ''' </summary>
    Private _SourceType As SourceType = Data.SourceType.Embedded

    Private _ResourceId As Integer = 0

    Private _ImageSource As String = String.Empty

    Private _Crypted As Boolean = False

    ''' <summary>
    ''' Both start as Empty, that is a zero size and a zero rectangle at the origin, until a caller
    ''' assigns them.
    ''' </summary>
    Private _Size As SizeF = SizeF.Empty

    Private _ContainerBounds As RectangleF = RectangleF.Empty
#End Region

#Region "Properties"
    Public Property SourceType() As SourceType
        Get
            Return _SourceType
        End Get
        Set(ByVal value As SourceType)
            _SourceType = value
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

    Public Property ImageSource() As String
        Get
            Return _ImageSource
        End Get
        Set(ByVal value As String)
            _ImageSource = value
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

    Public Property Size() As SizeF
        Get
            Return _Size
        End Get
        Set(ByVal value As SizeF)
            _Size = value
        End Set
    End Property

    Public Property ContainerBounds() As RectangleF
        Get
            Return _ContainerBounds
        End Get
        Set(ByVal value As RectangleF)
            _ContainerBounds = value
        End Set
    End Property
#End Region

End Class

Public Class Mask

#Region "Fields"
    ''' <summary>
    ''' Same starting values as Frame's image reference; Mask carries no size or bounds.
    ''' </summary>
    Private _SourceType As SourceType = Data.SourceType.Embedded

    Private _ResourceId As Integer = 0

    Private _ImageSource As String = String.Empty

    Private _Crypted As Boolean = False
#End Region

#Region "Properties"
    Public Property SourceType() As SourceType
        Get
            Return _SourceType
        End Get
        Set(ByVal value As SourceType)
            _SourceType = value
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

    Public Property ImageSource() As String
        Get
            Return _ImageSource
        End Get
        Set(ByVal value As String)
            _ImageSource = value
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
End Class

Public Class Fade

#Region "Fields"
    ''' <summary>
    ''' No initializers here: FadeType takes the enum's zero value, while Points and Blend start as
    ''' Nothing, so callers must check them before use.
    ''' </summary>
    Private _FadeType As FadeType

    Private _Points As PointF()

    Private _Blend As Blend
#End Region

#Region "Properties"
    Public Property FadeType() As FadeType
        Get
            Return _FadeType
        End Get
        Set(ByVal value As FadeType)
            _FadeType = value
        End Set
    End Property

    ''' <summary>
    ''' Points and Blend hand back the stored array and object themselves, so edits made through
    ''' them change this Fade.
    ''' </summary>
    Public Property Points() As PointF()
        Get
            Return _Points
        End Get
        Set(ByVal value As PointF())
            _Points = value
        End Set
    End Property


    Public Property Blend() As Drawing2D.Blend
        Get
            Return _Blend

        End Get
        Set(ByVal value As Drawing2D.Blend)
            _Blend = value
        End Set
    End Property
#End Region


End Class

''' <summary>
''' Stores a drop shadow and serializes it through IXmlSerializable; the field initializers below
''' are the values kept when an element is absent or empty on read.
''' </summary>
Public Class DropShadowBitmapEffect
    Implements IXmlSerializable

#Region "Fields"
    Private _Color As Color = Color.Black

    ''' <summary>
    ''' Direction starts at 315, distance at 2, opacity at 0.7 and softness at 1; the ! suffix makes
    ''' each literal a Single.
    ''' </summary>
    Private _Direction As Single = 315.0!

    Private _Distance As Single = 2.0!

    Private _Opacity As Single = 0.7!

    Private _Softness As Single = 1.0!
#End Region

#Region "Properties"
    Public Property Color() As Color
        Get
            Return _Color
        End Get
        Set(ByVal value As Color)
            _Color = value
        End Set
    End Property


    ''' <summary>
    ''' WriteXml writes Direction unconditionally, so this DefaultValue does not drop the element
    ''' from this class's XML.
    ''' </summary>
    <System.ComponentModel.DefaultValue(315)> Public Property Direction() As Single
        Get
            Return _Direction
        End Get
        Set(ByVal value As Single)
            _Direction = value
        End Set
    End Property


    Public Property Distance() As Single
        Get
            Return _Distance
        End Get
        Set(ByVal value As Single)
            _Distance = value
        End Set
    End Property

    Public Property Opacity() As Single
        Get
            Return _Opacity
        End Get
        Set(ByVal value As Single)
            _Opacity = value
        End Set
    End Property

    Public Property Softness() As Single
        Get
            Return _Softness
        End Get
        Set(ByVal value As Single)
            _Softness = value
        End Set
    End Property
#End Region

#Region "Serialization"
    ''' <summary>
    ''' Mirrors WriteXml: one top-level DropShadowBitmapEffect element whose sequence lists Color as
    ''' xsd:string and the four Single values as xsd:float, in writing order.
    ''' </summary>
    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Dim ColorElement As XmlSchemaElement
        Dim DirectionElement As XmlSchemaElement
        Dim DistanceElement As XmlSchemaElement
        Dim OpacityElement As XmlSchemaElement
        Dim SoftnessElement As XmlSchemaElement

        Dim namespaceName As String = "http://www.imaging.example/schemas/DropShadowBitmapEffect"
        Dim schema As XmlSchema = New XmlSchema()

        schema.Namespaces.Add("xsd", "http://www.w3.org/2001/XMLSchema")
        schema.Namespaces.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")
        schema.Namespaces.Add("tns", namespaceName)
        schema.Id = "DropShadowBitmapEffectSchema"
        schema.TargetNamespace = namespaceName

        Dim shadowElement As XmlSchemaElement = New XmlSchemaElement()
        shadowElement.Name = "DropShadowBitmapEffect"
        Dim shadowType As XmlSchemaComplexType = New XmlSchemaComplexType()
        Dim shadowSequence As XmlSchemaSequence = New XmlSchemaSequence()

        ColorElement = New XmlSchemaElement()
        ColorElement.Name = "Color"
        ColorElement.SchemaTypeName = New XmlQualifiedName("string", "http://www.w3.org/2001/XMLSchema")
        shadowSequence.Items.Add(ColorElement)

        DirectionElement = New XmlSchemaElement()
        DirectionElement.Name = "Direction"
        DirectionElement.SchemaTypeName = New XmlQualifiedName("float", "http://www.w3.org/2001/XMLSchema")
        shadowSequence.Items.Add(DirectionElement)

        DistanceElement = New XmlSchemaElement()
        DistanceElement.Name = "Distance"
        DistanceElement.SchemaTypeName = New XmlQualifiedName("float", "http://www.w3.org/2001/XMLSchema")
        shadowSequence.Items.Add(DistanceElement)

        OpacityElement = New XmlSchemaElement()
        OpacityElement.Name = "Opacity"
        OpacityElement.SchemaTypeName = New XmlQualifiedName("float", "http://www.w3.org/2001/XMLSchema")
        shadowSequence.Items.Add(OpacityElement)

        SoftnessElement = New XmlSchemaElement()
        SoftnessElement.Name = "Softness"
        SoftnessElement.SchemaTypeName = New XmlQualifiedName("float", "http://www.w3.org/2001/XMLSchema")
        shadowSequence.Items.Add(SoftnessElement)

        shadowType.Particle = shadowSequence
        shadowElement.SchemaType = shadowType
        schema.Items.Add(shadowElement)

        Return schema
    End Function

    ''' <summary>
    ''' Writes all five children every time, without the enclosing element, which the calling
    ''' XmlSerializer supplies; WriteValue renders each Single in invariant xsd:float form, so 0.7
    ''' becomes "0.7" whatever the thread culture.
    ''' </summary>
    Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
        writer.WriteStartElement("Color")
        writer.WriteString(XmlCustomFormatter.FromColor(Color))
        writer.WriteEndElement()

        writer.WriteStartElement("Direction")
        writer.WriteValue(Direction)
        writer.WriteEndElement()

        writer.WriteStartElement("Distance")
        writer.WriteValue(Distance)
        writer.WriteEndElement()

        writer.WriteStartElement("Opacity")
        writer.WriteValue(Opacity)
        writer.WriteEndElement()

        writer.WriteStartElement("Softness")
        writer.WriteValue(Softness)
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Consumes the wrapper start tag, then one child per loop pass until the next node is no
    ''' longer a start element, then the wrapper end tag; the children may come in any order.
    ''' </summary>
    Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        reader.ReadStartElement()
        reader.MoveToContent()

        While reader.IsStartElement
            ' An empty child such as <Opacity /> is stepped over, leaving the field at its current
            ' value, for example 0.7 on a new instance.
            If reader.IsEmptyElement Then
                reader.Read()
            Else
                Select Case reader.Name
                    Case "Color"
                        reader.ReadStartElement()
                        ' ReadString returns the element's text for XmlCustomFormatter.ToColor,
                        ' and the following ReadEndElement consumes the closing tag.
                        Color = XmlCustomFormatter.ToColor(reader.ReadString)
                        reader.ReadEndElement()
                    Case "Direction"
                        reader.ReadStartElement()
                        ' ReadContentAsFloat parses xsd:float text regardless of culture and
                        ' throws on anything else, which ends the read.
                        Direction = reader.ReadContentAsFloat()
                        reader.ReadEndElement()
                    Case "Distance"
                        reader.ReadStartElement()
                        Distance = reader.ReadContentAsFloat()
                        reader.ReadEndElement()
                    Case "Opacity"
                        reader.ReadStartElement()
                        Opacity = reader.ReadContentAsFloat()
                        reader.ReadEndElement()
                    Case "Softness"
                        reader.ReadStartElement()
                        Softness = reader.ReadContentAsFloat()
                        reader.ReadEndElement()
                    Case Else
                        ' Skip passes over an unknown element together with its children.
                        reader.Skip()
                End Select
            End If
        End While

        ' Leaves the reader after this object's end tag, where XmlSerializer continues with the
        ' next sibling.
        reader.ReadEndElement()
    End Sub

    ''' <summary>
    ''' Prints a "Validating" line, then WARNING: or ERROR: according to the event severity, then
    ''' the message, all to the console.
    ''' </summary>
    Private Sub ValidationCallback(ByVal sender As Object, ByVal args As System.Xml.Schema.ValidationEventArgs)
        Console.WriteLine("Validating")
        If args.Severity = System.Xml.Schema.XmlSeverityType.Warning Then
            Console.Write("WARNING: ")
        ElseIf args.Severity = System.Xml.Schema.XmlSeverityType.Error Then
            Console.Write("ERROR: ")
        End If

        Console.WriteLine(args.Message)
    End Sub
#End Region

End Class
