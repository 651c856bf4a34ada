' Describes a clipart element on a sheet: it extends SheetItem with the same image-reference
' fields Background uses (source type, path, resource id and encrypted flag) plus an aspect-ratio
' flag. It defines no XML methods of its own, unlike Background.
Imports SoltaVia.Compilation.Serialization

Public Class ClipartItem
    Inherits SheetItem

#Region "Fields"
    Private _SourceType As SourceType = Data.SourceType.Embedded

    Private _ImageSource As String = String.Empty

    Private _ResourceId As Integer = 0

    Private _Crypted As Boolean = False

    ''' <summary>
    ''' Has no initializer, so it starts False; the other fields set their starting values
    ''' explicitly.
    ''' </summary>
    Private _PreserveAspect As Boolean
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

    Public Property PreserveAspect() As Boolean
        Get
            Return _PreserveAspect
        End Get
        Set(ByVal value As Boolean)
            _PreserveAspect = value
        End Set
    End Property

#End Region

End Class
