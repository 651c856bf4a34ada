Imports System.Reflection

Namespace Global.SoltaVia.Project.v2

    ''' <summary>
    ''' The frame and every effect chosen for an image. Clone copies each part; Equals compares them
    ''' by value.
    ''' </summary>
    Public Class ImageAttributes

#Region " Fields "

        ''' <summary>
        ''' Clone, Equals and ResetEffects reach these m_ fields by reflection through Parts, so
        ''' each field must hold an AttributesBase and never Nothing. Clone casts every value to
        ''' AttributesBase and Equals calls Equals on it, so a field of another type, or one left
        ''' Nothing, makes them throw. This is the only FrameAttributes field, which is how
        ''' ResetEffects tells the frame from the effects.
        ''' </summary>
        Private m_FrameAttributes As New FrameAttributes
        Private m_HueAttributes As New HueAttributes
        ''' <summary>
        ''' Effects with no setting beyond Used share the plain EffectAttributes type and are told
        ''' apart only by their field, which Clone, Equals and ResetEffects handle like every other
        ''' part.
        ''' </summary>
        Private m_AutoColorScaleAttributes As New EffectAttributes
        Private m_ContrastBrightnessIntensityAttributes As New ContrastBrightnessIntensityAttributes
        Private m_ColorIntensityBalanceAttributes As New ColorIntensityBalanceAttributes
        Private m_GaussianAttributes As New GaussianAttributes
        Private m_GrayScaleAttributes As New EffectAttributes
        Private m_SepiaAttributes As New EffectAttributes
        Private m_ShadowEffectAttributes As New ShadowEffectAttributes
        Private m_WatermarkAttributes As New EffectAttributes
        Private m_PosterizeAttributes As New EffectAttributes
        Private m_ImpressionistAttributes As New EffectAttributes
        Private m_EmbossAttributes As New EffectAttributes
        Private m_OilifyAttributes As New EffectAttributes
        Private m_SubstractBackgroundAttributes As New EffectAttributes
        Private m_MotionBlurAttributes As New EffectAttributes

#End Region

#Region " Properties "

        ''' <summary>
        ''' No property has a setter: callers change a part through the returned object.
        ''' ResetEffects swaps in new effect objects, so an effect reference fetched before
        ''' ResetEffects no longer belongs to this instance afterwards; the frame object is kept.
        ''' </summary>
        Public ReadOnly Property FrameAttributes As FrameAttributes
            Get
                Return m_FrameAttributes
            End Get
        End Property

        Public ReadOnly Property HueAttributes As HueAttributes
            Get
                Return m_HueAttributes
            End Get
        End Property

        Public ReadOnly Property AutoColorScaleAttributes As EffectAttributes
            Get
                Return m_AutoColorScaleAttributes
            End Get
        End Property

        Public ReadOnly Property ContrastBrightnessIntensityAttributes As ContrastBrightnessIntensityAttributes
            Get
                Return m_ContrastBrightnessIntensityAttributes
            End Get
        End Property

        Public ReadOnly Property ColorIntensityBalanceAttributes As ColorIntensityBalanceAttributes
            Get
                Return m_ColorIntensityBalanceAttributes
            End Get
        End Property

        Public ReadOnly Property GaussianAttributes As GaussianAttributes
            Get
                Return m_GaussianAttributes
            End Get
        End Property

        Public ReadOnly Property GrayScaleAttributes As EffectAttributes
            Get
                Return m_GrayScaleAttributes
            End Get
        End Property

        Public ReadOnly Property SepiaAttributes As EffectAttributes
            Get
                Return m_SepiaAttributes
            End Get
        End Property

        Public ReadOnly Property ShadowEffectAttributes As ShadowEffectAttributes
            Get
                Return m_ShadowEffectAttributes
            End Get
        End Property

        Public ReadOnly Property WatermarkAttributes As EffectAttributes
            Get
                Return m_WatermarkAttributes
            End Get
        End Property

        Public ReadOnly Property PosterizeAttributes As EffectAttributes
            Get
                Return m_PosterizeAttributes
            End Get
        End Property

        Public ReadOnly Property ImpressionistAttributes As EffectAttributes
            Get
                Return m_ImpressionistAttributes
            End Get
        End Property

        Public ReadOnly Property EmbossAttributes As EffectAttributes
            Get
                Return m_EmbossAttributes
            End Get
        End Property

        Public ReadOnly Property OilifyAttributes As EffectAttributes
            Get
                Return m_OilifyAttributes
            End Get
        End Property

        Public ReadOnly Property SubstractBackgroundAttributes As EffectAttributes
            Get
                Return m_SubstractBackgroundAttributes
            End Get
        End Property

        Public ReadOnly Property MotionBlurAttributes As EffectAttributes
            Get
                Return m_MotionBlurAttributes
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' A copy that shares no part with this instance.
        ''' </summary>
        Public Function Clone() As ImageAttributes
            ' MemberwiseClone copies the field references, so at this point copy shares every part
            ' with Me; the loop then gives it each part's own Copy. A memberwise copy per part is
            ' enough because every property shown on the parts is a value type (Boolean, Integer,
            ' Rectangle).
            Dim copy As ImageAttributes = DirectCast(MemberwiseClone(), ImageAttributes)
            For Each part As FieldInfo In Parts()
                part.SetValue(copy, DirectCast(part.GetValue(Me), AttributesBase).Copy())
            Next
            Return copy
        End Function

        ''' <summary>
        ''' Equal when the frame and every effect hold the same values.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As ImageAttributes = TryCast(obj, ImageAttributes)
            If other Is Nothing Then Return False
            For Each part As FieldInfo In Parts()
                ' Each part is compared with the same field of other through
                ' AttributesBase.Equals, which checks the runtime type and then every public
                ' property; the first difference returns False.
                If Not part.GetValue(Me).Equals(part.GetValue(other)) Then Return False
            Next
            Return True
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' AttributesBase hashes only the part's runtime type, so this value matches for equal
            ' instances, as Equals requires, and does not change when a frame or effect value
            ' changes.
            Return m_FrameAttributes.GetHashCode()
        End Function

        ''' <summary>
        ''' Turns every effect off with its default values. The frame is kept.
        ''' </summary>
        Public Sub ResetEffects()
            For Each part As FieldInfo In Parts()
                ' The effect classes derive from EffectAttributes, not FrameAttributes, so only
                ' the frame field fails this test. CreateInstance runs the parameterless
                ' constructor of the field's type, giving for example a HueAttributes with Used
                ' False and Angle 0.
                If part.FieldType IsNot GetType(FrameAttributes) Then
                    part.SetValue(Me, Activator.CreateInstance(part.FieldType))
                End If
            Next
        End Sub

        Private Shared Function Parts() As FieldInfo()
            ' Returns only the fields ImageAttributes declares itself; no caller depends on their
            ' order.
            Return GetType(ImageAttributes).GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)
        End Function

#End Region

    End Class

    ''' <summary>
    ''' A part of ImageAttributes: equal to another of its type when every property is.
    ''' </summary>
    Public MustInherit Class AttributesBase

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            ' The runtime types must match exactly, so a HueAttributes never equals a plain
            ' EffectAttributes even with the same Used. GetProperties includes inherited
            ' properties such as Used, and Object.Equals compares the boxed values, a Rectangle by
            ' its position and size.
            If obj Is Nothing OrElse obj.GetType() IsNot Me.GetType() Then Return False
            For Each p As PropertyInfo In Me.GetType().GetProperties()
                If Not Object.Equals(p.GetValue(Me, Nothing), p.GetValue(obj, Nothing)) Then Return False
            Next
            Return True
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Equal parts always share a runtime type, so hashing the type stays consistent with
            ' Equals whatever the property values are.
            Return Me.GetType().GetHashCode()
        End Function

        ''' <summary>
        ''' A shallow copy; Clone relies on it to give each part its own object.
        ''' </summary>
        Friend Function Copy() As AttributesBase
            Return DirectCast(MemberwiseClone(), AttributesBase)
        End Function

    End Class

    ''' <summary>
    ''' The crop frame, in image pixels. An empty ClipRegion is the whole image; DefaultClipRegion
    ''' gives the width-to-height ratio kept while EnforceRelation is on.
    ''' </summary>
    Public Class FrameAttributes
        Inherits AttributesBase

        ''' <summary>
        ''' With EnforceRelation set and a DefaultClipRegion of 1200 by 800, the ratio kept is 3:2.
        ''' </summary>
        Public Property EnforceRelation As Boolean
        Public Property DefaultClipRegion As Rectangle
        Public Property ClipRegion As Rectangle
    End Class

    ''' <summary>
    ''' An effect that is applied when Used is set.
    ''' </summary>
    Public Class EffectAttributes
        Inherits AttributesBase

        Public Property Used As Boolean
    End Class

    Public Class HueAttributes
        Inherits EffectAttributes

        Public Property Angle As Integer
    End Class

    Public Class ContrastBrightnessIntensityAttributes
        Inherits EffectAttributes

        Public Property Contrast As Integer
        Public Property Brightness As Integer
        Public Property Intensity As Integer
    End Class

    Public Class ColorIntensityBalanceAttributes
        Inherits EffectAttributes

        Public Property Red As Integer
        Public Property Green As Integer
        Public Property Blue As Integer
    End Class

    Public Class GaussianAttributes
        Inherits EffectAttributes

        Public Property Ratio As Integer
    End Class

    Public Class ShadowEffectAttributes
        Inherits EffectAttributes

        Public Property Threshold As Integer
    End Class

End Namespace
