' Stand-in for the Crystal Reports runtime (CrystalDecisions.Shared): only what Funcion.ExportToPDF uses.
Namespace CrystalDecisions.Shared

    ''' <summary>
    ''' Holds only DiskFile, whereas the Crystal enum also has other destinations such as
    ''' NoDestination.
    ''' </summary>
    Public Enum ExportDestinationType
        DiskFile = 1
    End Enum

    Public Enum ExportFormatType
        PortableDocFormat = 5
    End Enum

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String
    End Class

    Public Class ExportOptions
        Public Property ExportDestinationType As ExportDestinationType
        Public Property ExportFormatType As ExportFormatType
        Public Property DestinationOptions As Object
    End Class

End Namespace
