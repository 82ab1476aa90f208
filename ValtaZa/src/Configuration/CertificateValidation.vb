Imports System.Net
Imports System.Security.Cryptography.X509Certificates

Namespace Configuration
    ''' <summary>
    ''' Judges the server certificates of HTTPS connections for the whole process. The PBX signs
    ''' its own certificate, so a certificate problem is logged and the certificate accepted.
    ''' </summary>
    Public Class CertificateValidation
        Implements ICertificatePolicy

        Public Function CheckValidationResult(ByVal srvPoint As ServicePoint, ByVal certificate As X509Certificate, ByVal request As WebRequest, ByVal certificateProblem As Integer) As Boolean Implements ICertificatePolicy.CheckValidationResult
            If certificateProblem <> 0 Then
                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Warning, AocCommon.Category.Network, "Certificate of " & request.RequestUri.Host & " accepted with problem " & Hex(certificateProblem))
            End If
            Return True
        End Function
    End Class
End Namespace
