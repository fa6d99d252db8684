' Maps om_user_status to its table keyed by user_status_id, requiring user_id and limiting status
' to 25 characters.
Imports System.Data.Entity.ModelConfiguration

Friend Class om_user_status_map : Inherits EntityTypeConfiguration(Of om_user_status)
    Sub New()
        HasKey(Function(o) o.user_status_id)
        Me.Property(Function(o) o.user_id).IsRequired()
        Me.Property(Function(o) o.status).HasMaxLength(25)
        ToTable("om_user_status")
    End Sub
End Class
