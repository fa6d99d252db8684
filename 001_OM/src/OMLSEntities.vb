''' <summary>
''' Provides an Entity Framework context over seven MySQL tables, and the attribute applies the
''' MySQL EF configuration. OMLSEntities supplies OMLSContext with a new connection from
''' CreateDbConnection and the cached compiled model from CreateDbModelBuilder. The AddTo methods
''' queue new rows on their sets until SaveChanges runs.
''' </summary>
<Data.Entity.DbConfigurationType(GetType(MySql.Data.Entity.MySqlEFConfiguration))>
Friend Class OMLSContext
    Inherits Data.Entity.DbContext

    Sub New(ByVal connection As Common.DbConnection, ByVal model As Data.Entity.Infrastructure.DbCompiledModel)

        ' Passing False means disposing the context does not dispose the connection.
        MyBase.New(connection, model, False)
    End Sub

    Public Property om_client_settings As Data.Entity.DbSet(Of om_client_settings)

    Public Property om_group_master As Data.Entity.DbSet(Of om_group_master)

    Public Property om_user_master As Data.Entity.DbSet(Of om_user_master)

    Public Property om_user_status As Data.Entity.DbSet(Of om_user_status)

    Public Property om_group_restriction As Data.Entity.DbSet(Of om_group_restriction)

    Public Property om_cluster_linkserver As Data.Entity.DbSet(Of om_cluster_linkserver)

    Public Property om_cluster_share_user As Data.Entity.DbSet(Of om_cluster_share_user)

    ''' <summary>
    ''' Add only marks the entity as Added; the row is inserted when SaveChanges runs.
    ''' </summary>
    Public Sub AddToom_client_settings(ByVal om_client_setting As om_client_settings)
        Me.om_client_settings.Add(om_client_setting)
    End Sub

    Public Sub AddToom_group_master(ByVal om_group_master As om_group_master)
        Me.om_group_master.Add(om_group_master)
    End Sub

    Public Sub AddToom_user_master(ByVal om_user_master As om_user_master)
        Me.om_user_master.Add(om_user_master)
    End Sub

    Public Sub AddToom_group_restriction(ByVal om_group_restriction As om_group_restriction)
        Me.om_group_restriction.Add(om_group_restriction)
    End Sub

    Public Sub AddToom_user_status(ByVal om_user_status As om_user_status)
        Me.om_user_status.Add(om_user_status)
    End Sub

End Class


Friend Class OMLSEntities
    Inherits OMLSContext
    Public Sub New()
        MyBase.New(CreateDbConnection, CreateDbModelBuilder)
    End Sub
    Public Sub New(connectionString As String)
        ' Another connection string changes only the database reached; the compiled model is the
        ' same one the default constructor uses.
        MyBase.New(CreateDbConnection(connectionString), CreateDbModelBuilder)
    End Sub


End Class
