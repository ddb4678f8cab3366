Imports System.Configuration
Imports System.Data.SqlClient

Namespace BD

    ''' <summary>
    ''' Conexión a la base de datos principal: la cadena "ABD" de los connectionStrings
    ''' del App.config del programa que carga la librería.
    ''' </summary>
    Public Class ABD
        Private ReadOnly NombreCadena As String

        Public Sub New()
            Me.New("ABD")
        End Sub

        Protected Sub New(ByVal nombre_cadena As String)
            NombreCadena = nombre_cadena
        End Sub

        ''' <summary>Devuelve una conexión nueva y abierta.</summary>
        Public Function Abrir() As SqlConnection
            Dim cnn As New SqlConnection
            Abrir(cnn)
            Return cnn
        End Function

        ''' <summary>Abre la conexión dada, si no lo está ya.</summary>
        Public Sub Abrir(ByVal cnn As SqlConnection)
            If cnn.State = ConnectionState.Open Then Return
            cnn.ConnectionString = ConfigurationManager.ConnectionStrings(NombreCadena).ConnectionString
            cnn.Open()
        End Sub

        ''' <summary>Cierra la conexión (cerrar una ya cerrada no hace nada).</summary>
        Public Sub Cerrar(ByVal cnn As SqlConnection)
            If cnn IsNot Nothing Then cnn.Close()
        End Sub
    End Class

    ''' <summary>
    ''' Conexión a la segunda base de datos: la cadena "BDDIG" del App.config.
    ''' </summary>
    Public Class BDDIG
        Inherits ABD

        Public Sub New()
            MyBase.New("BDDIG")
        End Sub
    End Class

End Namespace
