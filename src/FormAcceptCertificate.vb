Imports System.Security

Public Class FormAcceptCertificate
    ''' <summary>
    ''' Read by the caller after the form closes; both start False, so closing without a button
    ''' means rejected and not trusted.
    ''' </summary>
    Public userAccepted As Boolean = False
    Public userTrustIssuer As Boolean = False
    Private certificate As Security.Cryptography.X509Certificates.X509Certificate

	Public Sub New(serverCertificate As Security.Cryptography.X509Certificates.X509Certificate)
		InitializeComponent()
		' Keeps the certificate so the Load handler can show its issuer and expiry once the
		' controls exist.
		certificate = serverCertificate
	End Sub

	Private Sub FormAcceptCertificate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		' Centres the form in the working area of its screen; for example, a 1920-wide area and a
		' 400-wide form give a left offset of 760.
		Dim oResolution As Rectangle = Screen.FromPoint(Me.Location).WorkingArea
		Dim intLeft As Integer = oResolution.Left + (((oResolution.Width - Me.Width) \ 2))
		Dim intTop As Integer = oResolution.Top + (((oResolution.Height - Me.Height) \ 2))
		Dim ptCenter As New Point(intLeft, intTop)
		Me.Location = ptCenter

		lblIssue.Text = certificate.Issuer
		lblExpire.Text = certificate.GetExpirationDateString()

	End Sub

	Private Sub cmdReject_Click(sender As Object, e As EventArgs) Handles cmdReject.Click
		userAccepted = False
		' The trust check box is recorded on both reject and accept, so the caller gets the issuer
		' choice either way.
		userTrustIssuer = cbTrustSolvelia.Checked
		Me.Close()
    End Sub

	Private Sub cmdTrust_Click(sender As Object, e As EventArgs) Handles cmdTrust.Click
		userAccepted = True
		userTrustIssuer = cbTrustSolvelia.Checked
		Me.Close()

	End Sub
End Class
