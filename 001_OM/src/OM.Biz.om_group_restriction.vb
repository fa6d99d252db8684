' Maps om_group_restriction to its table with restriction_id as the key, limiting temp_id to 100
' characters.
Imports System.Data.Entity.ModelConfiguration

Friend Class om_group_restriction_map : Inherits EntityTypeConfiguration(Of om_group_restriction)
    Sub New()
        HasKey(Function(o) o.restriction_id)
        Me.Property(Function(o) o.temp_id).HasMaxLength(100)
        ToTable("om_group_restriction")

    End Sub
End Class
