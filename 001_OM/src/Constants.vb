''' <summary>
''' Declares shared string constants: single-character separators, a line feed, and a
''' three-character command separator.
''' </summary>
Module Constants

    Public Const EOM As String = ";"

    Public Const SEP As String = "^"

    Public Const LF As String = Chr(10)

    Public Const CMDSEP As String = "<D<"

    Public Const GCHT_DELIM As String = ","

End Module
