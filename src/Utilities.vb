''' <summary>
''' Collects helpers shared across the program: a Logger whose three methods carry no body, a
''' module-wide log instance, and two ICertificatePolicy implementations that judge certificates
''' from the problem code System.Net passes in. IgnoreCertificatePolicy accepts only a zero code;
''' SpecialCertificatePolicy also accepts codes found in the list given to its constructor.
''' </summary>
Friend Class Logger
    ''' <summary>
    ''' With the Conditional attribute, calls to these subs and the evaluation of their arguments
    ''' are omitted unless a NEVER symbol is defined.
    ''' </summary>
    <Conditional("NEVER")> Sub logInfo(p1 As String, p2 As String)

    End Sub
    <Conditional("NEVER")> Sub logWarning(p1 As String, p2 As String)

    End Sub
    <Conditional("NEVER")> Sub logDebug(p1 As String, p2 As String)

    End Sub
End Class
Public Module Utilities

    ''' <summary>
    ''' One shared Logger for the whole program, reached through the module without qualification.
    ''' </summary>
    Friend log As New Logger()

    Public Class IgnoreCertificatePolicy

        Implements System.Net.ICertificatePolicy

        Public Function CheckValidationResult(sp As System.Net.ServicePoint, cert As System.Security.Cryptography.X509Certificates.X509Certificate, request As System.Net.WebRequest, problem As Integer) As Boolean Implements System.Net.ICertificatePolicy.CheckValidationResult
            ' Returns True only for problem 0, so any reported certificate problem rejects the
            ' connection.
            Return problem = 0
        End Function

    End Class
    Public Class SpecialCertificatePolicy
        Implements System.Net.ICertificatePolicy

        Sub New(Optional allowedProblems As CertificateProblem() = Nothing)
            ' Nothing becomes an empty array, so with no list every nonzero problem is rejected.
            If allowedProblems Is Nothing Then allowedProblems = New CertificateProblem() {}
            Me.allowedProblems = allowedProblems
        End Sub

        Private allowedProblems As CertificateProblem()

        Function CheckValidationResult(sp As System.Net.ServicePoint, cert As System.Security.Cryptography.X509Certificates.X509Certificate, request As System.Net.WebRequest, problem As Integer) As Boolean Implements System.Net.ICertificatePolicy.CheckValidationResult
            If problem = 0 Then Return True
            ' Widens the Integer code to Long by adding 2^32 before it is converted to
            ' CertificateProblem and searched in allowedProblems.
            Dim fixedProblem As Long = problem + 4294967296L
            Return allowedProblems.Contains(CType(fixedProblem, CertificateProblem))
        End Function

        Public Enum CertificateProblem As Long
            CertCHAINING = -2146762486
            CertCN_NO_MATCH = -2146762481
            CertCRITICAL = -2146762491
            CertEXPIRED = -2146762495
            CertISSUERCHAINING = -2146762489
            CertMALFORMED = -2146762488
            CertPATHLENCONST = -2146762492
            CertPURPOSE = -2146762490
            CertREVOCATION_FAILURE = -2146762482
            CertREVOKED = -2146762484
            CertROLE = -2146762493
            CertUNTRUSTEDCA = -2146762478
            CertUNTRUSTEDROOT = -2146762487
            CertUNTRUSTEDTESTROOT = -2146762483
            CertVALIDITYPERIODNESTING = -2146762494
            CertWRONG_USAGE = -2146762480
        End Enum
    End Class


End Module
