Imports System.Data.Entity

''' <summary>
''' Creates the OMLSEntities database only when it does not already exist.
''' </summary>
Friend Class AfterCreateDatabaseIfNotExists(Of TContext As DbContext)
    Inherits CreateDatabaseIfNotExists(Of OMLSEntities)

End Class
