Imports System.Data.Entity.ModelConfiguration

Friend Class om_cluster_share_user_map : Inherits EntityTypeConfiguration(Of om_cluster_share_user)
    Sub New()
        ' One local user shared with one cluster link server.
        HasKey(Function(o) o.share_user_id)
        ToTable("om_cluster_share_user")
    End Sub
End Class
