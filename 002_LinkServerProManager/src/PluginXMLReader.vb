Imports System.Xml
Public Class PluginXMLReader
    Public Name As String = String.Empty
    Public Description As String = String.Empty
    Public Author As String = String.Empty
    Public Version As String = String.Empty
    Public [Date] As String = String.Empty
    Public URL As String = String.Empty
    Sub ReadXMLAttributesfromXMLFile(ByVal xmlFileLocation As String)
        Dim reader As XmlTextReader = Nothing
        Try
            ' Reset first, so elements missing from this file stay empty rather than keeping
            ' values from an earlier read.
            Name = String.Empty
            Description = String.Empty
            Author = String.Empty
            Version = String.Empty
            [Date] = String.Empty
            URL = String.Empty
            reader = New XmlTextReader(xmlFileLocation)
            reader.WhitespaceHandling = WhitespaceHandling.None
            ' Elements are matched by name at any depth, and a repeated element overwrites the
            ' earlier value. ReadString stops on the element's end tag, so the next Read reaches the
            ' following element whatever the order. An error keeps whatever was read before it.
            While reader.Read()
                If reader.Name.ToString() = "name" Then
                    Name = Trim(reader.ReadString().ToString)
                End If
                If reader.Name.ToString() = "description" Then
                    Description = Trim(reader.ReadString().ToString)
                End If
                If reader.Name.ToString() = "author" Then
                    Author = Trim(reader.ReadString().ToString)
                End If
                If reader.Name.ToString() = "version" Then
                    Version = Trim(reader.ReadString().ToString)
                End If
                If reader.Name.ToString() = "date" Then
                    [Date] = Trim(reader.ReadString().ToString)
                End If
                If reader.Name.ToString() = "default-url" Then
                    URL = Trim(reader.ReadString().ToString)
                End If
            End While
            reader.Close()
            reader = Nothing
        Catch ex As Exception

        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Sub
End Class
