' Stand-in for the Crystal Reports runtime (CrystalDecisions.CrystalReports.Engine): a report with no
' content that exports itself as a PDF of one blank page. Only what Funcion.ExportToPDF uses.
Imports System.IO
Imports System.Text
Imports CrystalDecisions.Shared

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Public ReadOnly Property ExportOptions As New ExportOptions

        ''' <summary>
        ''' Ignores ExportFormatType and ExportDestinationType and always writes to the DiskFileName
        ''' in DestinationOptions, whereas Crystal exports in the chosen format to the chosen
        ''' destination.
        ''' </summary>
        Public Sub Export()
            Dim destino As DiskFileDestinationOptions = CType(ExportOptions.DestinationOptions, DiskFileDestinationOptions)
            Dim objetos() As String = {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] >>"}
            Dim pdf As New StringBuilder("%PDF-1.4" & vbLf)
            Dim posiciones As New List(Of Integer)
            For i As Integer = 0 To objetos.Length - 1
                posiciones.Add(pdf.Length)
                pdf.Append(i + 1).Append(" 0 obj" & vbLf).Append(objetos(i)).Append(vbLf & "endobj" & vbLf)
            Next
            Dim xref As Integer = pdf.Length
            pdf.Append("xref" & vbLf & "0 ").Append(objetos.Length + 1).Append(vbLf & "0000000000 65535 f " & vbLf)
            For Each posicion As Integer In posiciones
                pdf.Append(posicion.ToString("0000000000")).Append(" 00000 n " & vbLf)
            Next
            pdf.Append("trailer" & vbLf & "<< /Size ").Append(objetos.Length + 1).Append(" /Root 1 0 R >>" & vbLf)
            pdf.Append("startxref" & vbLf).Append(xref).Append(vbLf & "%%EOF" & vbLf)
            File.WriteAllText(destino.DiskFileName, pdf.ToString(), Encoding.ASCII)
        End Sub
    End Class

End Namespace
