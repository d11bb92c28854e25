''' <summary>
''' The licence settings of the program, kept in CUtility's settings store, and two helpers that fit
''' the licence windows to the screen.
''' </summary>
Partial Public Class CUtility

    ''' <summary>
    ''' The licence server's name or IP address, or the instance ID of a cloud or machine-locked
    ''' licence.
    ''' </summary>
    Public Property ServerID As String
        Get
            Return ReadSetting("ServerID", String.Empty)
        End Get
        Set(value As String)
            WriteSetting("ServerID", value)
        End Set
    End Property

    ''' <summary>
    ''' The port of the network licence server.
    ''' </summary>
    Public Property LockServerPort As String
        Get
            Return ReadSetting("LockServerPort", String.Empty)
        End Get
        Set(value As String)
            WriteSetting("LockServerPort", value)
        End Set
    End Property

    ''' <summary>
    ''' The chosen licence type as its text ("Network License", "Machine-Locked", "Cloud License",
    ''' "Trial"); empty until one is chosen.
    ''' </summary>
    Public Property LicenseType As String
        Get
            Return ReadSetting("LicenseType", String.Empty)
        End Get
        Set(value As String)
            WriteSetting("LicenseType", value)
        End Set
    End Property

    ''' <summary>
    ''' The expiry shown for the licence, and the seat counts of the last look at the server.
    ''' </summary>
    Public Property ExpiryDate As String
        Get
            Return ReadSetting("ExpiryDate", String.Empty)
        End Get
        Set(value As String)
            WriteSetting("ExpiryDate", value)
        End Set
    End Property

    Public Property TotalLicense As String
        Get
            Return ReadSetting("TotalLicense", String.Empty)
        End Get
        Set(value As String)
            WriteSetting("TotalLicense", value)
        End Set
    End Property

    Public Property TotalLicenseInUse As String
        Get
            Return ReadSetting("TotalLicenseInUse", String.Empty)
        End Get
        Set(value As String)
            WriteSetting("TotalLicenseInUse", value)
        End Set
    End Property

    ''' <summary>
    ''' Lets the pictures of a form scale with it: every picture box, nested ones included, shows its
    ''' whole image fitted to its size, so artwork drawn for 96 DPI fills the box at any DPI.
    ''' </summary>
    Public Shared Sub SetImageScaling(ByVal oForm As Form)
        ScaleImages(oForm.Controls)
    End Sub

    Private Shared Sub ScaleImages(ByVal controls As Control.ControlCollection)
        For Each oControl As Control In controls
            If TypeOf oControl Is PictureBox Then DirectCast(oControl, PictureBox).SizeMode = PictureBoxSizeMode.Zoom
            ScaleImages(oControl.Controls)
        Next
    End Sub

    ''' <summary>
    ''' Keeps a form on the screen it is shown on: a form that reaches past that screen's working
    ''' area (e.g. at a location saved on a screen no longer there) is centred in it.
    ''' </summary>
    Public Shared Sub GetFormLocationAsPerScreen(ByVal oForm As Form)
        Dim oArea As Rectangle = Screen.FromControl(oForm).WorkingArea
        If Not oArea.Contains(oForm.Bounds) Then
            oForm.Location = New Point(oArea.Left + Math.Max(0, (oArea.Width - oForm.Width) \ 2), oArea.Top + Math.Max(0, (oArea.Height - oForm.Height) \ 2))
        End If
    End Sub

End Class
