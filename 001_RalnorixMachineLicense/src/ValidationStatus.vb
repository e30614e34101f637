''' <summary>
''' Validation outcomes: two success kinds, then failure reasons numbered 2 through 8.
''' </summary>
Public Enum ValidationStatus
    Success = 0
    TempSuccess = 1
    MissingOrIncorrectApplication = 2
    SignatureVerificationError = 3
    InvalidCertificate = 4
    MissingInstallKey = 5
    IncorrectSystem = 6
    DemoExpired = 7
    DemoNoInternetDate = 8
End Enum
