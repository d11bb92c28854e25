''' <summary>
''' The licensing state that the parts share while the program runs: the licence model in use and
''' what the renewal timer is to do.
''' </summary>
Public NotInheritable Class ClsCommonLicensing

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The licence models. The parts name one model several ways; the names of one model share its
    ''' value, so a test written with one name matches a value stored under another.
    ''' </summary>
    Public Enum ClientLicensingModel
        ''' <summary>A trial licence of this machine (also TrialLicense).</summary>
        Trial = 0
        TrialLicense = Trial
        ''' <summary>A seat from a licence server in the user's network (also Network_Local, NetworkLicense).</summary>
        NetworkLocal = 1
        Network_Local = NetworkLocal
        NetworkLicense = NetworkLocal
        ''' <summary>A licence locked to this machine (also StandAlone, MachineLocked).</summary>
        StandAloneLocal = 2
        StandAlone = StandAloneLocal
        MachineLocked = StandAloneLocal
        ''' <summary>A seat from the cloud licence server (also Cloud).</summary>
        NetworkCloud = 3
        Cloud = NetworkCloud
    End Enum

    ''' <summary>
    ''' What the licence-renewal timer is to do: run again, stop, or nothing because no licence is
    ''' held.
    ''' </summary>
    Public Enum TimerOptions
        LicenseLess = 0
        StopTimer = 1
        RestartTimer = 2
    End Enum

    ''' <summary>
    ''' The licence model of the current check; a new check maps the stored licence type to it.
    ''' </summary>
    Public Shared oLicenseType As ClientLicensingModel

    ''' <summary>
    ''' Set at start-up and after an activation; the entry point starts the renewal timer for
    ''' RestartTimer.
    ''' </summary>
    Public Shared oTimerOptions As TimerOptions

End Class
