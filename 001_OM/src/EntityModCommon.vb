Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure

Module EntityModCommon
    ''' <summary>
    ''' Connects to the program's own database through CONNECTIONSTRING; both overloads go through
    ''' CreateConnection so the charset alias is in place before any connection exists.
    ''' </summary>
    Public Function CreateDbConnection() As Common.DbConnection
        Return CreateConnection(CONNECTIONSTRING)
    End Function
    ''' <summary>
    ''' A connection to another database than the library's (the admin program's LSDb).
    ''' </summary>
    Public Function CreateDbConnection(connectionString As String) As Common.DbConnection
        Return CreateConnection(connectionString)
    End Function
    Public Function CreateDbModelBuilder() As DbCompiledModel
        Dim cache As ICacheManager = New MemoryCacheManager
        ' CreateCompiledModel is only the factory for the key OMLSPRO_DbModel; it builds the model
        ' when the cache holds no entry under that key.
        Return cache.Get(Of DbCompiledModel)("OMLSPRO_DbModel", Function() CreateCompiledModel)
    End Function

    Private Function CreateConnection(connectionString As String) As DbConnection
        ' The flag makes the alias run once; it is set only after the mapping has changed, so if
        ' the reflection throws, the next connection tries again.
        If Not _charSetAliased Then
            ' MariaDB reports utf8mb3, a name connector 6.9.5 does not know: alias it to utf8 once.
            Dim charSetMap = GetType(MySql.Data.MySqlClient.MySqlConnection).Assembly.GetType("MySql.Data.MySqlClient.CharSetMap")
            ' Runs CharSetMap's static constructor so the mapping field is filled before it is
            ' read.
            Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(charSetMap.TypeHandle)
            Dim mapping = charSetMap.GetField("mapping", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
            ' The utf8mb3 key now points at the same entry as utf8.
            mapping("utf8mb3") = mapping("utf8")
            _charSetAliased = True
        End If
        Return New MySql.Data.MySqlClient.MySqlConnection(connectionString)
    End Function
    Private _charSetAliased As Boolean


    Private Function CreateCompiledModel() As DbCompiledModel
        ' The model is built before any context exists: load the context's MySQL configuration first.
        DbConfiguration.LoadConfiguration(GetType(OMLSContext))
        ' Compiles against the MySql.Data.MySqlClient provider with manifest token 5.6, turning
        ' the builder's mappings into the model every context receives.
        Return GetBuilder.Build(New System.Data.Entity.Infrastructure.DbProviderInfo("MySql.Data.MySqlClient", "5.6")).Compile()

    End Function

    ''' <summary>
    ''' Returns a fresh builder with the seven table mappings registered; adding a table means
    ''' adding its map here and a DbSet on OMLSContext.
    ''' </summary>
    Public Function GetBuilder() As DbModelBuilder
        Dim builder As New DbModelBuilder()

        builder.Configurations.Add(New om_client_settings_map())
        builder.Configurations.Add(New om_group_master_map())
        builder.Configurations.Add(New om_user_master_map())
        builder.Configurations.Add(New om_group_restriction_map())
        builder.Configurations.Add(New om_user_status_map())
        builder.Configurations.Add(New om_cluster_linkserver_map())
        builder.Configurations.Add(New om_cluster_share_user_map())

        Return builder
    End Function

End Module
