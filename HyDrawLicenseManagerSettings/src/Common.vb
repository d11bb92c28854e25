''' <summary>
''' The licence settings that the licence check (part 005) and the extension entry point (part 007)
''' share: the licensed feature, the message caption, the re-activation periods of a machine-locked
''' licence, the days before expiry on which warnings show, the trusted-storage folder name, the
''' licensing environment and the longest interval between two syncs of a licence server.
''' </summary>
Public NotInheritable Class Common

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The feature that the licence server grants; a checkout asks for it by name and version.
    ''' </summary>
    Public Shared ReadOnly DesiredFeatureName As String = "HyDrawCAD"
    Public Shared ReadOnly DesiredFeatureVersion As String = "2022.0"

    ''' <summary>
    ''' Caption of the licence message boxes.
    ''' </summary>
    Public Shared ReadOnly MsgBoxCaption As String = "HyDraw CAD 2022"

    ''' <summary>
    ''' A machine-locked licence is activated again online once a year, and checked in and out again
    ''' once it is older than a month (in days).
    ''' </summary>
    Public Shared ReadOnly ReActivateSAYearly As Integer = 365
    Public Shared ReadOnly ReActivateSAMonthly As Integer = 30

    ''' <summary>
    ''' Days before the yearly re-activation falls due from which the machine-locked licence asks
    ''' for it.
    ''' </summary>
    Public Shared ReadOnly SALicenseValidationTimeInDays As Integer = 30

    ''' <summary>
    ''' Days left on which an expiry warning shows: the first is a notice, the later ones are
    ''' critical, and the fourth (one day left) says the licence expires today.
    ''' </summary>
    Public Shared ReadOnly CloudFirstLicenseValidationTimeInDays As Integer = 30
    Public Shared ReadOnly CloudSecondLicenseValidationTimeInDays As Integer = 15
    Public Shared ReadOnly CloudThirdLicenseValidationTimeInDays As Integer = 7
    Public Shared ReadOnly CloudFourthLicenseValidationTimeInDays As Integer = 1

    ''' <summary>
    ''' Folder of this product below VEST\Embedded where the licences' trusted storage is kept.
    ''' </summary>
    Public Shared ReadOnly TrustedStorageLocationFolder As String = "HyDrawCAD2022"

    ''' <summary>
    ''' "Production" for the licensing service that sells the product; any other name is its test
    ''' environment.
    ''' </summary>
    Public Shared ReadOnly LicenseEnvironment As String = "Production"

    ''' <summary>
    ''' Longest time, in hours, that a local licence server may go without syncing to the licensing
    ''' service before its licences stop working.
    ''' </summary>
    Public Shared ReadOnly MaxSycnInterval As Double = 720

End Class
