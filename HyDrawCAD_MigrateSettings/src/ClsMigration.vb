Imports Microsoft.Win32

''' <summary>
''' Carries the settings of an earlier release over to this one. Each release keeps its settings as
''' the values of HKLM\Software\VEST\HyDraw\R&lt;year&gt;\HyDraw-&lt;code&gt;\HyDrawVariable. Part 007
''' calls it once after a new installation that is not migrated yet (IsMigrated False) and then
''' clears the installation flag itself.
''' </summary>
Public Class ClsMigration

    Private Const ProductKey As String = "Software\VEST\HyDraw"
    Private Const CurrentRelease As Integer = 2022
    ''' <summary>The installation flags belong to each release and are not carried over.</summary>
    Private ReadOnly InstallationValues As String() = {"IsNewInstallation", "IsMigrated"}

    ''' <summary>True when the settings of an earlier release are in the registry.</summary>
    Public Function IsPreviousCADVersionAvailable() As Boolean
        Return PreviousReleaseKey() IsNot Nothing
    End Function

    ''' <summary>
    ''' Copies the settings of the latest earlier release into this release's keys of the same
    ''' names; with Overwrite False a value this release already holds is kept. Every key copied to
    ''' is marked IsMigrated True.
    ''' </summary>
    Public Sub MigrateSettings(ByVal Overwrite As Boolean)
        Dim sPrevious As String = PreviousReleaseKey()
        If sPrevious Is Nothing Then Exit Sub
        Using oPrevious As RegistryKey = Registry.LocalMachine.OpenSubKey(sPrevious)
            For Each sCode As String In oPrevious.GetSubKeyNames()
                Using oSource As RegistryKey = oPrevious.OpenSubKey(sCode & "\HyDrawVariable")
                    If oSource Is Nothing Then Continue For
                    Using oTarget As RegistryKey = Registry.LocalMachine.CreateSubKey(ProductKey & "\R" & CurrentRelease & "\" & sCode & "\HyDrawVariable")
                        For Each sName As String In oSource.GetValueNames()
                            If InstallationValues.Contains(sName, StringComparer.OrdinalIgnoreCase) Then Continue For
                            If Overwrite OrElse oTarget.GetValue(sName) Is Nothing Then
                                oTarget.SetValue(sName, oSource.GetValue(sName), oSource.GetValueKind(sName))
                            End If
                        Next
                        oTarget.SetValue("IsMigrated", "True")
                    End Using
                End Using
            Next
        End Using
    End Sub

    ''' <summary>The key of the latest release before this one (R2021, R2020 ...), or Nothing.</summary>
    Private Function PreviousReleaseKey() As String
        Using oProduct As RegistryKey = Registry.LocalMachine.OpenSubKey(ProductKey)
            If oProduct Is Nothing Then Return Nothing
            Dim iLatest As Integer = 0
            For Each sName As String In oProduct.GetSubKeyNames()
                Dim iYear As Integer
                If sName.StartsWith("R") AndAlso Integer.TryParse(sName.Substring(1), iYear) AndAlso iYear < CurrentRelease AndAlso iYear > iLatest Then
                    iLatest = iYear
                End If
            Next
            If iLatest = 0 Then Return Nothing
            Return ProductKey & "\R" & iLatest
        End Using
    End Function

End Class
