Imports System
Imports System.Xml.Serialization
Imports System.IO


Public Class Serialization

    'Writes the serialized object to the given file.

    Public Shared Sub Serialize(Of T)(ByVal Obj As T, ByVal sFile As String)

        ' The serializer is built for T, not for the runtime type of Obj, so a derived instance
        ' must be of a type the serializer for T already knows.
        Dim mySerializer As XmlSerializer = New XmlSerializer(GetType(T))

        'Create StreamWriter To Our File.
        Using sw As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(sFile, False)
            Try
                ' Serialize and write the object to the disk.
                mySerializer.Serialize(sw, Obj)
            Catch ex As Exception
                Throw
            Finally
                ' Always close our stream.
                sw.Close()
            End Try
        End Using

    End Sub

    'Deserializes the data in the given file into an object of type T.
    Public Shared Function Deserialize(Of T)(ByVal Obj As T, ByVal sFile As String) As T
        ' Create an instance of the XmlSerializer class;
        ' specify the type of object to deserialize
        Dim mySerializer As XmlSerializer = New XmlSerializer(GetType(T))

        'Create StreamReader To Our File.
        Dim dObj As T = Nothing
        Using sr As System.IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(sFile)
            Try
                ' Obj only fixes T; its value is never read. A malformed file throws to the caller
                ' instead of returning Nothing.
                dObj = CType(mySerializer.Deserialize(sr), T)
            Catch ex As Exception
                Throw
            Finally
                ' Always close our stream.
                sr.Close()
            End Try
        End Using

        Return dObj
    End Function

End Class
