Option Strict On
Option Explicit On

''' <summary>
''' Numbers are fixed per member. Stored or compared values would shift if members were
''' renumbered.
''' </summary>
Public Enum InstallationModes
    ''' <summary>
    ''' Zero is this member, so an unset value means activation is required.
    ''' </summary>
    SyncActivationRequired = 0
    SyncAllowDeferred = 1
    AsyncAllowDeferred = 2
End Enum

''' <summary>
''' The results from the validation and installation procedures.
''' These numbers differ from SigningResults (InvalidCode is 100 here but 2 there). Values must
''' be mapped by member, never cast between the two enums. New codes need an unused number.
''' </summary>
Public Enum InstallErrorResults
    ''' Successful installation with no errors
    NoError = 0
    ''' The activation code used was designated as multiple use- installation succeeded, but would not have succeeded if more installations had been made.
    CodeReuseWarning = 1
    ''' The code was successfully activated but on a temporary basis.
    DeferServerError = 2
    ''' Async activation request has been forwarded to the server and will be activated automatically
    AsyncRequestStarted = 3
    ''' No servers are specified for this system
    NoLicenseServers = 4
    ''' the demo version of this application exists on a system that also has the registered version
    DemoInstallOnPrevRegisteredSystem = 5
    ''' A fatal error (one that most likely requires contacting the vendor) occured. Installation failed
    FatalError = 99
    ''' The activation code was not recognized. Installation failed.
    InvalidCode = 100
    ''' The activation code is one of the types which cannot be used more than once. Installation failed.
    CodeReuseBlocked = 101
    ''' The certificate is not valid for this system. Move to a new system or activate again.
    ''' This error is only reported if a valid activation code was for a prior use of this development system.
    ''' If you run this from a different system (e.g. a test system), you should get error InvalidCode or CodeReuseBlocked
    InvalidCertificate = 102
    ''' A server error occured and it was necessary to contact the vendor. You should use DeferServerError instead of this error for temporary errors
    ''' that can be resolved by running again later
    ServerError = 103
    ''' The specified application is has not yet been uploaded by the application vendor. You should use deferServerError instead of this error for temporary errors
    ''' that can be resolved by running again later
    NoSuchApplication = 104
    ' The installation code does not grant a non-expiring license, and the system is activated as a valid installation.
    DemoInstallOnRegisteredSystem = 105
    ' Validation failed due to the fact that a code has expired (used mainly for demo codes)
    DemoExpired = 106
    ' Encoding Certificate to save failed - possibly a permissions issure (this is normally not a necessary step and can't
    ' result from a user-granted token.
    CertSaveError = 107
    NoOperationCalled = 108
End Enum
