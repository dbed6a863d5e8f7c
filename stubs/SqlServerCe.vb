' Stand-in for SQL Server Compact (System.Data.SqlServerCe) and ErikEJ.SqlCe bulk copy, which no registry serves.
Namespace System.Data.SqlServerCe
    Public Class SqlCeConnection
    End Class
    Public Class SqlCeCommand
    End Class
    Public Class SqlCeDataReader
    End Class
    Public Class SqlCeDataAdapter
    End Class
    Public Class SqlCeEngine
    End Class
    Public Class SqlCeResultSet
    End Class
    Public Enum ResultSetOptions
        None = 0
        Scrollable = 2
    End Enum
End Namespace
Namespace ErikEJ.SqlCe
    Public Class SqlCeBulkCopy
    End Class
End Namespace
