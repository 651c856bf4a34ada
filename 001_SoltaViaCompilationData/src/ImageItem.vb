''' <summary>
''' Describes a picture placed on a sheet, extending SheetItem with a source path, optional Border,
''' Frame, Mask, Fade and drop shadow objects, and a region geometry type. Only the geometry type
''' has an initializer, Rectangle. The source and every effect start as Nothing, so a new item has
''' no effects until they are assigned, and callers must check each one for Nothing. The properties
''' pass values straight through with no validation. Of these effects, DropShadowBitmapEffect writes
''' its own XML, while Frame, Mask and Fade are plain property holders.
''' </summary>
Public Class ImageItem
    Inherits SheetItem

#Region "Fields"
    Private _Source As String

    Private _Border As Border

    Private _Frame As Frame

    Private _Mask As Mask

    Private _Fade As Fade

    Private _Shadow As DropShadowBitmapEffect

    Private _GeometryType As RegionGeometryType = Data.RegionGeometryType.Rectangle

#End Region

#Region "Properties"
    Public Property Source() As String
        Get
            Return _Source
        End Get
        Set(ByVal value As String)
            _Source = value
        End Set
    End Property

    Public Property Border() As Border
        Get
            Return _Border
        End Get
        Set(ByVal value As Border)
            _Border = value
        End Set
    End Property

    Public Property Frame() As Frame
        Get
            Return _Frame
        End Get
        Set(ByVal value As Frame)
            _Frame = value
        End Set
    End Property

    Public Property Mask() As Mask
        Get
            Return _Mask
        End Get
        Set(ByVal value As Mask)
            _Mask = value
        End Set
    End Property

    Public Property Fade() As Fade
        Get
            Return _Fade
        End Get
        Set(ByVal value As Fade)
            _Fade = value
        End Set
    End Property

    Public Property Shadow() As DropShadowBitmapEffect
        Get
            Return _Shadow
        End Get
        Set(ByVal value As DropShadowBitmapEffect)
            _Shadow = value
        End Set
    End Property


    Public Property GeometryType() As RegionGeometryType
        Get
            Return _GeometryType
        End Get
        Set(ByVal value As RegionGeometryType)
            _GeometryType = value
        End Set
    End Property
#End Region


End Class
