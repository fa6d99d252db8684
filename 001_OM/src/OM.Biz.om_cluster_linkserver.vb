Imports System.Data.Entity.ModelConfiguration

Friend Class om_cluster_linkserver_map : Inherits EntityTypeConfiguration(Of om_cluster_linkserver)
    Sub New()
        ' A remote link server of the cluster, as the admin program's Cluster Link Server view keeps it.
        HasKey(Function(o) o.cluster_linkserver_id)
        Me.Property(Function(o) o.linkserver_ip).HasMaxLength(100)
        Me.Property(Function(o) o.unique_identification_name).HasMaxLength(100)
        Me.Property(Function(o) o.user_type).HasMaxLength(1)
        Me.Property(Function(o) o.status_message).HasMaxLength(200)
        ToTable("om_cluster_linkserver")
    End Sub
End Class
