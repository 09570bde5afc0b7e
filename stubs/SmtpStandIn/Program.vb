' A stand-in SMTP server for trying Pk18Az.SendEmail on this machine; it delivers nothing.
' Usage: SmtpStandIn <port> <certificate.pem>
' It makes a self-signed certificate for localhost, writes it to the given path as PEM, listens on
' 127.0.0.1 at the port offering STARTTLS with that certificate, and prints every message it receives.
Imports System.Buffers
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading
Imports SmtpServer
Imports SmtpServer.ComponentModel
Imports SmtpServer.Protocol
Imports SmtpServer.Storage

Module Program
    Sub Main(args As String())
        Dim request As New CertificateRequest("CN=localhost", RSA.Create(2048), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1)
        Dim names As New SubjectAlternativeNameBuilder()
        names.AddDnsName("localhost")
        request.CertificateExtensions.Add(names.Build())
        Dim certificate As X509Certificate2 = request.CreateSelfSigned(DateTimeOffset.Now.AddDays(-1), DateTimeOffset.Now.AddYears(1))
        File.WriteAllText(args(1), certificate.ExportCertificatePem())

        Dim options = New SmtpServerOptionsBuilder().ServerName("localhost").Endpoint(
            Sub(endpoint) endpoint.Endpoint(New IPEndPoint(IPAddress.Loopback, CInt(args(0)))).Certificate(certificate)).Build()
        Dim services As New ServiceProvider()
        services.Add(New PrintingMessageStore())
        Dim running As Task = New SmtpServer.SmtpServer(options, services).StartAsync(CancellationToken.None)
        Console.WriteLine($"SMTP stand-in listening on 127.0.0.1:{args(0)}")
        running.Wait()
    End Sub
End Module

' Prints each message received: its recipients, then its text.
Class PrintingMessageStore
    Inherits MessageStore

    Public Overrides Function SaveAsync(context As ISessionContext, transaction As IMessageTransaction, buffer As ReadOnlySequence(Of Byte), cancellationToken As CancellationToken) As Task(Of SmtpResponse)
        Console.WriteLine("Message to: " & String.Join(", ", transaction.To.Select(Function(mailbox) $"{mailbox.User}@{mailbox.Host}")))
        Console.WriteLine(System.Text.Encoding.UTF8.GetString(buffer.ToArray()))
        Return Task.FromResult(SmtpResponse.Ok)
    End Function
End Class
