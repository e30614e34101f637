Option Strict On
Option Explicit On

''' <summary>
''' Event data carrying the outcome of one license installation attempt.
''' </summary>
Public Class ClientLicenseEventArgs
    Inherits EventArgs

    ''' The results for installing the license
    Public InstallResults As InstallErrorResults
    Public Sub New(ByVal results As InstallErrorResults)
        InstallResults = results
    End Sub
End Class
