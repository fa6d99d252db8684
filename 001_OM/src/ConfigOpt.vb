Friend Class ConfigOpt

   'Bindable Options
   ' Itmes not specified will be treated as System Default!
   Private Shared DSoptions As DataSet

   Private Shared mConfigFileName As String
   Public Shared ReadOnly Property ConfigFileName As String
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

      If DSoptions.Tables.Count = 0 Then NewData()
   End Sub

   Public Shared Sub Reload()
      DSoptions = Nothing
      Initialize(mConfigFileName)
   End Sub

   Private Shared Sub NewData()
      Dim table As DataTable = New DataTable("ConfigValues")
      table.Columns.Add("Name", Type.GetType("System.String"))
      table.Columns.Add("Value", Type.GetType("System.String"))

      table.Columns("Name").ColumnMapping = MappingType.Attribute
      table.Columns("Value").ColumnMapping = MappingType.Attribute
      If DSoptions.Tables("ConfigValues") Is Nothing Then
         DSoptions.Tables.Add(table)
      End If
   End Sub

   ''' <summary>
   ''' Get Options. retuns defaultvalue, If the option not specified
   ''' </summary>
   ''' <param name="Name">Does not require a section prefix! eg: GetOption("Name", " ")</param>
   ''' <param name="DefaultValue"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Shared Function GetOption(ByVal Name As String, Optional ByVal DefaultValue As String = "") As String
      Try
         Dim dv As DataView = DSoptions.Tables("ConfigValues").DefaultView
         dv.RowFilter = "Name=" & "'" & Replace(Name, "'", "''") & "'"
         If dv.Count > 0 Then
            Return CStr(dv(0)(1))
         Else
            Return DefaultValue
         End If
      Catch ex As Exception
         Return DefaultValue
      End Try

   End Function

End Class
