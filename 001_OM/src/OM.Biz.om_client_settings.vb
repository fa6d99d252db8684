' Configures the Entity Framework mapping of om_client_settings to its table, keyed by
' client_setting_id, with voice_server_ip capped at 50 characters.
Imports System.Data.Entity.ModelConfiguration

Friend Class om_client_settings_map : Inherits EntityTypeConfiguration(Of om_client_settings)
    Sub New()
        HasKey(Function(o) o.client_setting_id)
        Me.Property(Function(o) o.voice_server_ip).HasMaxLength(50)
        ToTable("om_client_settings")

    End Sub
End Class
