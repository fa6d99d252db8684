Namespace Istartd

    Public Class Config
        ''' <summary>
        ''' Where the built-in database ("D") is: the path modCommon gives it (option DBPath, else the
        ''' program folder). It is the database OMLs of the MariaDB server on this machine.
        ''' </summary>
        Public Shared Function GetSqlCePath() As String
            Dim dbPath As String = CURDIRPATH
            If Not String.IsNullOrEmpty(ConfigOpt.GetOption("DBPath", "")) Then dbPath = ConfigOpt.GetOption("DBPath", "")
            Return dbPath & "\OMLs.sdf"
        End Function
    End Class

End Namespace
