''' <summary>
''' Keeps application settings as name/value pairs in a shared DataSet that is loaded from and saved
''' to an XML file. Initialize must run first: it records the file name, loads the file if it exists
''' while ignoring read errors, and creates an empty ConfigValues table if nothing was loaded.
''' GetOption and SetOption find a row by name through a row filter on the table's default view.
''' Store writes the whole set back to the file.
''' </summary>
Public Class ConfigOpt
    Private Shared DSoptions As DataSet
    Private Shared mConfigFileName As String
    Public Shared ReadOnly Property ConfigFileName() As String
        Get
            Return mConfigFileName
        End Get
    End Property
    Public Shared Sub Initialize(ByVal ConfigFile As String)
        mConfigFileName = ConfigFile
        DSoptions = New DataSet("ConfigOpt")
        If IO.File.Exists(ConfigFile) Then
            Try
                DSoptions.ReadXml(ConfigFile)
            Catch
            End Try
        End If
        ' A missing or unreadable file leaves the DataSet with no tables, so an empty ConfigValues
        ' table is created in its place.
        If DSoptions.Tables.Count = 0 Then NewData()
    End Sub
    Public Shared Sub Reload()
        DSoptions = Nothing
        Initialize(mConfigFileName)
    End Sub
    Private Shared Sub NewData()
        Dim dtb As DataTable = New DataTable("ConfigValues")
        dtb.Columns.Add("Name", Type.GetType("System.String"))
        dtb.Columns.Add("Value", Type.GetType("System.String"))
        ' Attribute mapping makes WriteXml store each pair as Name and Value attributes on one
        ' element rather than as child elements.
        dtb.Columns("Name").ColumnMapping = MappingType.Attribute
        dtb.Columns("Value").ColumnMapping = MappingType.Attribute
        DSoptions.Tables.Add(dtb)
    End Sub
    Public Shared Sub Store()
        Store(mConfigFileName)
    End Sub
    Public Shared Sub Store(ByVal ConfigFile As String)
        ' Saving to a new path also makes it the target of later Store() and Reload() calls.
        mConfigFileName = ConfigFile
        DSoptions.WriteXml(ConfigFile)
    End Sub
    Public Shared Function GetOption(ByVal Name As String, Optional ByVal DefaultValue As String = "") As String
        ' Before Initialize, lookups return the default instead of failing.
        If DSoptions Is Nothing Then Return DefaultValue
        Dim dtv As DataView = DSoptions.Tables("ConfigValues").DefaultView
        ' Single quotes are doubled for the filter syntax, so the name it's becomes Name='it''s'.
        dtv.RowFilter = "Name='" & Replace(Name, "'", "''") & "'"
        If dtv.Count > 0 Then
            Return CStr(dtv.Item(0).Item(1))
        End If
        Return DefaultValue
    End Function
    Public Shared Sub SetOption(ByVal Name As String, ByVal Value As String)
        Dim dtv As DataView = DSoptions.Tables("ConfigValues").DefaultView
        dtv.RowFilter = "Name='" & Replace(Name, "'", "''") & "'"
        ' Only the first matching row is updated; SetOption itself never adds a second row with
        ' the same name.
        If dtv.Count > 0 Then
            dtv.Item(0).Item(1) = Value
        Else
            Dim dtr As DataRow = DSoptions.Tables("ConfigValues").NewRow
            dtr("Name") = Name
            dtr("Value") = Value
            DSoptions.Tables("ConfigValues").Rows.Add(dtr)
        End If
    End Sub
End Class
