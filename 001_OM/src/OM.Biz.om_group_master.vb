' Maps om_group_master to its table with group_id as the key. name is required and capped at 100
' characters, and filter_type at 2.
Imports System.Data.Entity.ModelConfiguration

Friend Class om_group_master_map : Inherits EntityTypeConfiguration(Of om_group_master)
    Sub New()
        HasKey(Function(o) o.group_id)
        Me.Property(Function(o) o.name).IsRequired().HasMaxLength(100)
        Me.Property(Function(o) o.filter_type).HasMaxLength(2)

        ToTable("om_group_master")
    End Sub
End Class
