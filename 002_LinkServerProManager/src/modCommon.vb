''' <summary>
''' Keeps the shared database handle and the helpers that build it from saved configuration options
''' or clear Entity Framework's cached models. OpenDBConnection replaces gLS each time it succeeds.
''' </summary>
Module modCommon
    ''' <summary>
    ''' Set only by OpenDBConnection; it stays Nothing until a call succeeds and keeps its old value
    ''' if one fails.
    ''' </summary>
    Public gLS As OM.OMLSDB.LSDb

    Public Const RestartLinkServerMsg As String = "You will need to restart Link Server Pro Service for the changes to take effect."

    Public Sub ClearDbCompiledModelCache()
        Dim cachedModelsFld As Reflection.FieldInfo
        Try
            Dim cachedModel As Object
            ' If the type, field or Clear method isn't found, the exception is swallowed and
            ' nothing is cleared.
            Dim tyLazyInternalContext As System.Type = Type.GetType("System.Data.Entity.Internal.LazyInternalContext, EntityFramework, Version=4.1.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089")
            cachedModelsFld = tyLazyInternalContext.GetField("CachedModels", Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            cachedModel = cachedModelsFld.GetValue(Nothing)
            cachedModel.GetType.InvokeMember("Clear", Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance, Nothing, cachedModel, Nothing)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub OpenDBConnection()
        Try
            Dim providerId As OM.OMLSDB.DTO.ProviderEnum = OM.OMLSDB.DTO.ProviderEnum.SqlCe
            Dim installer As New OM.OMLSDB.DTO.InstallService
            Dim ProviderByUser As String = ConfigOpt.GetOption("DatabaseType", "D")
            ' Any DatabaseType other than "D", which is also the default when unset, selects SQL
            ' Server; "D" keeps SQL CE.
            If ProviderByUser <> "D" Then
                providerId = OM.OMLSDB.DTO.ProviderEnum.Sql
            End If
            installer.Initialize(providerId)
            ' The same "D" test as above, so the installer's provider matches the connection built
            ' here.
            If ConfigOpt.GetOption("DatabaseType", "D") = "D" Then
                gLS = New OM.OMLSDB.LSDb(Config.GetSqlCePath)
            Else
                Dim conn As String = ConfigOpt.GetOption("SQLConnection", "")
                Dim db As String = ConfigOpt.GetOption("Database", "")
                Dim userid As String = ConfigOpt.GetOption("Username", "")
                ' Only the password is decrypted; the other values are used as stored and are
                ' empty when unset.
                Dim password As String = DecryptStr(ConfigOpt.GetOption("Passw", ""), "OM")
                gLS = New OM.OMLSDB.LSDb(conn, db, userid, password)
            End If
        Catch ex As Exception
            ' Errors are logged and shown but not rethrown, so callers can't assume gLS was set.
            Func.AppendFile("*** Error in OpenDBConnection: " & ex.Message)
            If ex.StackTrace IsNot Nothing Then
                Func.AppendFile(ex.StackTrace.ToString)
            End If
            MsgBox("OpenDBConnection: " & ex.Message, MsgBoxStyle.Critical, "Linkserver Promanager")
        End Try
    End Sub

End Module
