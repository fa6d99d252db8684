Imports System.Data.Entity

''' <summary>
''' IDatabaseInitializer interface.
''' </summary>
Friend Interface IDatabaseInitializer
    ''' <summary>
    ''' Separate from the Entity Framework interface of the same name; it takes no context.
    ''' </summary>
    Sub SetDatabaseInitializer()
End Interface
