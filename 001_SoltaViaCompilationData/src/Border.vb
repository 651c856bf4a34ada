''' <summary>
''' Border of an ImageItem. It holds no settings of its own yet; XmlSerializer writes it as an
''' empty element, so a set Border loads back as set.
''' </summary>
<Serializable()> _
Public Class Border

End Class
