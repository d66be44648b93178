Imports System.Globalization
Imports System.IO
Imports System.Xml

Namespace ProfileManager
''' <summary>
''' Reads the recording profiles from Profiles.xml beside the program: each list holds the standard
''' profiles, or with custom True the user's own. A profile's attributes are its properties.
''' </summary>
Public Class ProfileExtractor
    Private ReadOnly _profiles As New XmlDocument

    Public Sub New()
        ' CodeBase is where the program is installed, also when it runs from a shadow copy.
        _profiles.Load(Path.Combine(Path.GetDirectoryName(New Uri(GetType(ProfileExtractor).Assembly.CodeBase).LocalPath), "Profiles.xml"))
    End Sub

    Public Function GetWMVProfiles(custom As Boolean) As Dictionary(Of String, WMV)
        Return GetProfiles(Of WMV)("WMV", custom)
    End Function

    Public Function GetAVIProfiles(custom As Boolean) As Dictionary(Of String, AVI)
        Return GetProfiles(Of AVI)("AVI", custom)
    End Function

    Public Function GetMPEG4Profiles(custom As Boolean) As Dictionary(Of String, MPEG4)
        Return GetProfiles(Of MPEG4)("MPEG4", custom)
    End Function

    ''' <summary>
    ''' The name of the standard WMV profile at that place in the list; Nothing past its end.
    ''' </summary>
    Public Function GetWMVProfileByIndex(index As Integer) As String
        Dim names As New List(Of String)(GetWMVProfiles(False).Keys)
        Return If(index >= 0 AndAlso index < names.Count, names(index), Nothing)
    End Function

    ''' <summary>
    ''' The settings of the named WebM profile as key and value; empty for a name not in the list.
    ''' </summary>
    Public Function GetWebmProfileSettingsByName(name As String) As Dictionary(Of String, String)
        Dim settings As New Dictionary(Of String, String)
        For Each profile As XmlElement In _profiles.SelectNodes("/Profiles/WEBM")
            If profile.GetAttribute("Name") <> name Then Continue For
            For Each setting As XmlElement In profile.SelectNodes("Setting")
                settings(setting.GetAttribute("Key")) = setting.GetAttribute("Value")
            Next
        Next
        Return settings
    End Function

    Private Function GetProfiles(Of T As New)(kind As String, custom As Boolean) As Dictionary(Of String, T)
        Dim profiles As New Dictionary(Of String, T)
        For Each element As XmlElement In _profiles.SelectNodes("/Profiles/" & kind)
            If (element.GetAttribute("Custom") = "true") <> custom Then Continue For
            Dim profile As New T
            For Each attribute As XmlAttribute In element.Attributes
                Dim target = GetType(T).GetProperty(attribute.Name)
                If target Is Nothing Then Continue For
                If target.PropertyType Is GetType(Guid) Then
                    target.SetValue(profile, New Guid(attribute.Value))
                Else
                    target.SetValue(profile, Convert.ChangeType(attribute.Value, target.PropertyType, CultureInfo.InvariantCulture))
                End If
            Next
            profiles(element.GetAttribute("Name")) = profile
        Next
        Return profiles
    End Function
End Class
End Namespace
