Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure

Module EntityModCommon
    Public Function CreateDbConnection() As Common.DbConnection
        Return CreateConnection()
    End Function
    Public Function CreateDbModelBuilder() As DbCompiledModel
        Dim cache As ICacheManager = New MemoryCacheManager
        Return cache.Get(Of DbCompiledModel)("OMLSPRO_DbModel", Function() CreateCompiledModel)
    End Function

    Private Function CreateConnection() As DbConnection
        If Not _charSetAliased Then
            ' MariaDB reports utf8mb3, a name connector 6.9.5 does not know: alias it to utf8 once.
            Dim charSetMap = GetType(MySql.Data.MySqlClient.MySqlConnection).Assembly.GetType("MySql.Data.MySqlClient.CharSetMap")
            Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(charSetMap.TypeHandle)
            Dim mapping = charSetMap.GetField("mapping", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
            mapping("utf8mb3") = mapping("utf8")
            _charSetAliased = True
        End If
        Return New MySql.Data.MySqlClient.MySqlConnection(CONNECTIONSTRING)
    End Function
    Private _charSetAliased As Boolean


    Private Function CreateCompiledModel() As DbCompiledModel
        Return GetBuilder.Build(New System.Data.Entity.Infrastructure.DbProviderInfo("MySql.Data.MySqlClient", "5.6")).Compile()

    End Function

    Public Function GetBuilder() As DbModelBuilder
        Dim builder As New DbModelBuilder()

        builder.Configurations.Add(New om_client_settings_map())
        builder.Configurations.Add(New om_group_master_map())
        builder.Configurations.Add(New om_user_master_map())
        builder.Configurations.Add(New om_group_restriction_map())
        builder.Configurations.Add(New om_user_status_map())

        Return builder
    End Function

End Module
