' Converts between CSV text and in-memory data. An array of objects becomes CSV by reflecting over
' the public properties of the first element's type: a quoted header row of property names comes
' first, then one quoted row per object. The qualifier character is doubled inside values, and
' ExportProgress is raised once after all rows are written. Import reads a file into a DataTable
' of text columns, splitting on commas with quote-enclosed fields and taking the first line as
' column names.
Imports System.Text
Imports System.Data.OleDb
Public Class CSVImportExport
    Public Sub New()
        TextDelimiter = ","
        TextQualifiers = """"
        HasColumnHeaders = True
    End Sub
    Public Property TextDelimiter As Char
    Public Property TextQualifiers As Char
    Public Property HasColumnHeaders As Boolean
    ''' <summary>
    ''' Expects a non-empty array, because the column set is taken from the type of users(0).
    ''' </summary>
    Public Function CsvFromDatatable(ByVal users As Object()) As String
        Dim rslt As New StringBuilder
        CreateRows(users, rslt)
        Return rslt.ToString
    End Function


    Private Function ReplaceCSVFormat(ByVal value As String) As String
        If Not String.IsNullOrEmpty(value) Then
            ' Doubles each qualifier so it survives quoting: with the default quote character, a"b
            ' becomes a""b and is written as "a""b".
            value = value.Replace(TextQualifiers.ToString, TextQualifiers.ToString + TextQualifiers.ToString)
        End If
        Return value
    End Function
    Private Sub CreateRows(ByVal users As Object(), ByVal tbl As StringBuilder)
        ' Every row is read with this one property list, so each element must be of this type or
        ' one derived from it.
        Dim ObjectType As Type = users(0).GetType
        For Each col As Reflection.PropertyInfo In ObjectType.GetProperties
            tbl.Append(TextQualifiers & ReplaceCSVFormat(col.Name) & TextQualifiers & TextDelimiter)
        Next
        ' Drops the delimiter left after the last header field, so "A","B", becomes "A","B".
        If tbl.Length > 0 Then tbl.Remove(tbl.Length - 1, 1)
        tbl.AppendLine()

        For Each user As Object In users
            For Each col As Reflection.PropertyInfo In ObjectType.GetProperties
                ' A property holding Nothing passes through ReplaceCSVFormat unchanged and
                ' concatenates as empty text, giving "" for that field.
                tbl.Append(TextQualifiers & ReplaceCSVFormat(CStr(col.GetValue(user, Nothing))) & TextQualifiers & TextDelimiter)
            Next
            If tbl.Length > 0 Then tbl.Remove(tbl.Length - 1, 1)
            tbl.AppendLine()
        Next

        ' Raised once per export, after the last row, not once per row.
        RaiseEvent ExportProgress()
    End Sub

    Public Function CsvToDataTable(ByVal filename As String) As DataTable
        Dim dsUsers As New DataSet
        ' Shows a message box and returns Nothing instead of throwing, so callers must check the
        ' result before using it.
        If String.IsNullOrEmpty(filename) Then
            MsgBox("File is required!")
            Return Nothing
        End If
        If IO.File.Exists(filename) = False Then
            MsgBox("File not exists!")
            Return Nothing
        End If

        ' The first line gives the column names; every field is read as text.
        Dim table As DataTable = dsUsers.Tables.Add("Users")
        Using parser As New FileIO.TextFieldParser(filename)
            parser.SetDelimiters(",")
            parser.HasFieldsEnclosedInQuotes = True
            If Not parser.EndOfData Then
                For Each columnName As String In parser.ReadFields()
                    table.Columns.Add(columnName)
                Next
            End If
            While Not parser.EndOfData
                ' A row with fewer fields than header columns leaves the remaining cells empty,
                ' while a row with more fields makes Rows.Add throw.
                table.Rows.Add(parser.ReadFields())
            End While
        End Using
        ' Tables(0) is the "Users" table created above, the only table in this DataSet.
        Return dsUsers.Tables(0)
    End Function

    Public Event ExportProgress()
End Class
