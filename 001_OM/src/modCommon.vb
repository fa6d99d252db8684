Imports System.Data.SqlClient

''' <summary>
''' Process-wide settings, set up once by the module's shared constructor on first use of any
''' member.
''' </summary>
Module modCommon

    Public LINKSERVERID As Long
    Private _CONNECTIONSTRING As String

    Public OLSPROSERVICE As LSProService
    Public CURDIRPATH As String
    Public DATABASETYPE As String

    Public gPack As Packet

    ''' <summary>
    ''' Init must run first because SetConnectionString builds the ls.cfg path from CURDIRPATH. An
    ''' exception here, such as Packet failing to build, appears as a TypeInitializationException on
    ''' first access to the module.
    ''' </summary>
    Sub New()
        Init()
        SetConnectionString()
    End Sub
    Private Sub Init()
        CURDIRPATH = System.Configuration.ConfigurationManager.AppSettings("LSConfigPath")
        gPack = New Packet("PACKET_PASSWORD", "IV_PLACEHOLDER16")
        ' Falls back to the process working directory when LSConfigPath is missing or empty.
        If String.IsNullOrEmpty(CURDIRPATH) Then CURDIRPATH = System.Environment.CurrentDirectory
        OLSPROSERVICE = New LSProService
    End Sub

    ''' <summary>
    ''' Returns the cached string, which the module constructor fills before any caller can reach
    ''' this.
    ''' </summary>
    Function CONNECTIONSTRING() As String
        Return _CONNECTIONSTRING
    End Function

    Private Sub SetConnectionString()
        ' Keeps a connection string that is already cached instead of rebuilding it.
        If String.IsNullOrEmpty(_CONNECTIONSTRING) = False Then Exit Sub
        ConfigOpt.Initialize(CURDIRPATH & "\ls.cfg")

        DATABASETYPE = ConfigOpt.GetOption("DatabaseType", "D")
        ' The default D selects the built-in local database, and any other DatabaseType reads the
        ' host, database, user and encrypted password from ls.cfg.
        If DATABASETYPE = "D" Then
            Dim dbPath As String
            dbPath = ConfigOpt.GetOption("DBPath", "")
            If String.IsNullOrEmpty(dbPath) Then dbPath = CURDIRPATH
            Console.WriteLine("LSPro: " & dbPath)
            dbPath += "\OMLs.sdf"
            _CONNECTIONSTRING = SqlCEConnectionString(dbPath)
        Else
            Dim host As String = ConfigOpt.GetOption("SQLConnection", "")
            Dim db As String = ConfigOpt.GetOption("Database", "")
            Dim user As String = ConfigOpt.GetOption("Username", "")
            ' The Passw option goes through DecryptStr with a fixed key before it enters the
            ' connection string.
            Dim pass As String = DecryptStr(ConfigOpt.GetOption("Passw", ""), "CONFIG_KEY_PLACEHOLDER")
            _CONNECTIONSTRING = SqlServerConnectionString(host, db, user, pass)
        End If
    End Sub

    Friend Function SqlServerConnectionString(HostName As String, DataBase As String, UserName As String,
                                                PassWord As String) As String
        ' Built through MySqlConnectionStringBuilder, which takes care of quoting each value in
        ' the resulting string.
        Dim Builder As New MySql.Data.MySqlClient.MySqlConnectionStringBuilder
        Builder.Server = HostName
        Builder.Database = DataBase
        Builder.UserID = UserName
        Builder.Password = PassWord
        ' PersistSecurityInfo = True keeps the password in the connection's ConnectionString after
        ' it opens, where it would otherwise be dropped.
        Builder.PersistSecurityInfo = True
        Return Builder.ToString
    End Function

    ''' <summary>
    ''' The built-in database is database OMLs on the MariaDB server of this machine.
    ''' </summary>
    Private Function SqlCEConnectionString(dbPath As String) As String
        Return SqlServerConnectionString("localhost", "OMLs", "om", "DB_PASSWORD")
    End Function
 
End Module
