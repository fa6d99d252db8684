Imports System.Data.Entity

''' <summary>
''' Creates the OMLSEntities database only when it does not already exist.
''' </summary>
Friend Class AfterCreateDatabaseIfNotExists(Of TContext As DbContext)
    Inherits CreateDatabaseIfNotExists(Of OMLSEntities)

    ''' <summary>
    ''' Seeds what the code assumes is there: the group "Others" and the administrator login
    ''' (admin / admin) with which the admin program is entered.
    ''' </summary>
    Protected Overrides Sub Seed(context As OMLSEntities)
        context.AddToom_group_master(New om_group_master With {.name = "Others", .filter_type = ""})
        context.AddToom_user_master(New om_user_master With {.login_name = "admin", .display_name = "Administrator", .password = CryptoService.Md5AddSecret("admin"), .role = "A", .group_id = 0, .gender = "M", .active = True, .created_date = Now})
        context.SaveChanges()
    End Sub

End Class
