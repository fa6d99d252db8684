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
        If DATABASETYPE = "D" Then
            Return New System.Data.Entity.Infrastructure.SqlCeConnectionFactory("System.Data.SqlServerCe.4.0").CreateConnection(CONNECTIONSTRING)
        End If
        Return New SqlConnectionFactory().CreateConnection(CONNECTIONSTRING)
    End Function


    Private Function CreateCompiledModel() As DbCompiledModel
        If DATABASETYPE = "D" Then

            Return GetBuilder.Build(New System.Data.Entity.Infrastructure.DbProviderInfo("System.Data.SqlServerCe.4.0", "4.0")).Compile()
        End If
        Return GetBuilder.Build(New System.Data.Entity.Infrastructure.DbProviderInfo("System.Data.SqlClient", "2000")).Compile()

    End Function

    Public Function GetBuilder() As DbModelBuilder
        Dim builder As New DbModelBuilder()

        builder.Configurations.Add(New om_client_settings_map())
        builder.Configurations.Add(New om_group_master_map())
        builder.Configurations.Add(New om_user_master_map())
        builder.Configurations.Add(New om_group_restriction_map())
        builder.Configurations.Add(New om_user_status_map())
        builder.Conventions.Remove(Of IncludeMetadataConvention)()

        Return builder
    End Function

End Module
