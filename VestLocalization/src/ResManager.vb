Imports System.Globalization
Imports System.Resources
Imports System.Text

''' <summary>
''' Localized texts of the program. The strings live in the Strings resource of this assembly;
''' the current UI culture picks the resource the way a .NET ResourceManager does, with English
''' (the neutral resource) as the fallback.
''' </summary>
Public Class ResManager

    Private Shared ReadOnly oResources As New ResourceManager("VestLocalization.Strings", GetType(ResManager).Assembly)

    ''' <summary>
    ''' The text of the key in the current UI culture; Nothing when no resource holds the key.
    ''' </summary>
    Public Function GetString(ByVal key As String) As String
        Return oResources.GetString(key, CultureInfo.CurrentUICulture)
    End Function

    ''' <summary>
    ''' The culture the texts are shown in.
    ''' </summary>
    Public Function GetCurrentCulture() As CultureInfo
        Return CultureInfo.CurrentUICulture
    End Function

    ''' <summary>
    ''' The English culture, for comparisons that must not change with the user's language.
    ''' </summary>
    Public Function GetEnCurrentCulture() As CultureInfo
        Return CultureInfo.GetCultureInfo("en-US")
    End Function

    ''' <summary>
    ''' Relabels a form: the caption and the text of every control, nested ones included, are
    ''' looked up under their key (the designer's English text in words run together, e.g.
    ''' "Server Name/IP Address" gives ServerNameIPAddress); a text with no resource stays as it is.
    ''' </summary>
    Public Sub UpdateFromResourceFile(ByVal controls As Control.ControlCollection, ByRef caption As String)
        caption = Translate(caption)
        Relabel(controls)
    End Sub

    Private Sub Relabel(ByVal controls As Control.ControlCollection)
        For Each oControl As Control In controls
            oControl.Text = Translate(oControl.Text)
            Relabel(oControl.Controls)
        Next
    End Sub

    Private Function Translate(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return text
        Dim key As New StringBuilder
        Dim startOfWord As Boolean = True
        For Each c As Char In text.Replace("'", "")
            If Char.IsLetterOrDigit(c) Then
                key.Append(If(startOfWord, Char.ToUpperInvariant(c), c))
                startOfWord = False
            Else
                startOfWord = True
            End If
        Next
        If key.Length = 0 Then Return text
        Dim sTranslated As String = GetString(key.ToString())
        Return If(sTranslated, text)
    End Function

End Class
