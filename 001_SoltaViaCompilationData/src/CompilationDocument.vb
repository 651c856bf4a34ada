' Loads and saves a CompilationProject as XML through XmlSerializer: both Open overloads replace
' the Project property with a newly deserialized object, and Save writes the current Project to a
' file.
Imports System.Xml

Public Class CompilationDocument
    Public Property Project() As CompilationProject

    Public Sub Open(ByVal file As String)
        Dim fs As System.IO.FileStream = Nothing

        Try

            Dim xmls As System.Xml.Serialization.XmlSerializer = _
                New System.Xml.Serialization.XmlSerializer(GetType(CompilationProject))

            fs = New System.IO.FileStream(file, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Dim xr As XmlTextReader = New XmlTextReader(fs)
            ' With no resolver, external DTDs or entities referenced by the file are not fetched
            ' while parsing.
            xr.XmlResolver = Nothing
            ' Project is assigned only after Deserialize succeeds, so a malformed file leaves the
            ' previous project in place; the Finally block closes the file in both cases.
            Me.Project = CType(xmls.Deserialize(xr), CompilationProject)

        Finally
            If Not fs Is Nothing Then
                fs.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Does not close the stream; the caller keeps ownership of it.
    ''' </summary>
    Public Sub Open(ByVal stream As System.IO.Stream)
        Dim xmls As System.Xml.Serialization.XmlSerializer = _
                    New System.Xml.Serialization.XmlSerializer(GetType(CompilationProject))

        Dim xr As New XmlTextReader(stream)
        xr.XmlResolver = Nothing
        Me.Project = CType(xmls.Deserialize(xr), CompilationProject)
    End Sub

    Public Sub Save(ByVal file As String)
        Dim fs As System.IO.FileStream = Nothing

        Try
            Dim xmls As System.Xml.Serialization.XmlSerializer = _
                New System.Xml.Serialization.XmlSerializer(GetType(CompilationProject))

            ' FileMode.Create overwrites an existing file from the start.
            fs = New System.IO.FileStream(file, System.IO.FileMode.Create)
            Dim tw As System.IO.StreamWriter = New System.IO.StreamWriter(fs)

            xmls.Serialize(tw, Me.Project)

        Finally
            If Not fs Is Nothing Then
                fs.Close()
            End If
        End Try
    End Sub
End Class
