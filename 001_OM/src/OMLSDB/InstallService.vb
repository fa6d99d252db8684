Namespace OMLSDB.DTO

    ''' <summary>
    ''' Sets the database up for the admin program: the seeding initializer, which makes and seeds a database on its first use.
    ''' </summary>
    Public Class InstallService
        Implements IDatabaseInitializer

        ''' <summary>
        ''' Both providers are MariaDB here, so the provider changes nothing.
        ''' </summary>
        Public Sub Initialize(provider As ProviderEnum)
            SetDatabaseInitializer()
        End Sub

        Private Sub SetDatabaseInitializer() Implements IDatabaseInitializer.SetDatabaseInitializer
            ' An LSDb on another database meets the same initializer when it first uses it.
            Database.SetInitializer(New AfterCreateDatabaseIfNotExists(Of OMLSEntities))
        End Sub
    End Class

End Namespace
