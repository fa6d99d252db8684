Namespace OMLSDB.DTO

    ''' <summary>
    ''' Sets the database up for the admin program: the seeding initializer, and the library's database made to exist.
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
            Using db As New OMLSEntities
                db.Database.Initialize(False)
            End Using
        End Sub
    End Class

End Namespace
