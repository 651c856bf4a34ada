''' <summary>
''' Where an image comes from: Embedded is a resource of the compilation, found by ResourceId;
''' File is a path held in ImageSource.
''' </summary>
Public Enum SourceType
    Embedded
    File
End Enum

''' <summary>
''' Outline of the region an ImageItem shows its photo in.
''' </summary>
Public Enum RegionGeometryType
    Rectangle
    Ellipse
End Enum

''' <summary>
''' How a Fade runs: along the line through its Points, or outward from its centre.
''' </summary>
Public Enum FadeType
    Linear
    Radial
End Enum
