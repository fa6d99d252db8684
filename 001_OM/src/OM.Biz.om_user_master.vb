' Maps om_user_master to the om_user_master table with user_id as the key. login_name and
' display_name are required, and most other text columns get length caps. By default, Entity
' Framework validation rejects SaveChanges when a value exceeds its cap.
Imports System.Data.Entity.ModelConfiguration

Friend Class om_user_master_map : Inherits EntityTypeConfiguration(Of om_user_master)
    Sub New()
        HasKey(Function(o) o.user_id)
        Me.Property(Function(o) o.login_name).IsRequired().HasMaxLength(100)
        Me.Property(Function(o) o.display_name).IsRequired().HasMaxLength(50)
        Me.Property(Function(o) o.password).HasMaxLength(100)
        Me.Property(Function(o) o.role).HasMaxLength(1)
        Me.Property(Function(o) o.local_time_zone).HasMaxLength(30)
        Me.Property(Function(o) o.business_phone).HasMaxLength(20)
        Me.Property(Function(o) o.mobile_phone).HasMaxLength(20)
        Me.Property(Function(o) o.fax).HasMaxLength(20)
        Me.Property(Function(o) o.gender).HasMaxLength(1)
        ' IsMaxLength gives notes the provider's largest length rather than a fixed cap, for
        ' example nvarchar(max) on SQL Server.
        Me.Property(Function(o) o.notes).IsMaxLength()
        Me.Property(Function(o) o.ml).HasMaxLength(8)
        Me.Property(Function(o) o.email).HasMaxLength(200)
        Me.Property(Function(o) o.photo).HasMaxLength(100)
        Me.Property(Function(o) o.cluster_display_name).HasMaxLength(50)
        Me.Property(Function(o) o.cluster_group_name).HasMaxLength(100)
        ToTable("om_user_master")
    End Sub
End Class
