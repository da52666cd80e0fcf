' Holds application-wide settings for Newtonsoft.Json: database server and name, a system
' password, a license key, a barcode type, and the last license validation result. Because every
' property is Shared, all code reads and writes one process-wide copy without creating an
' instance.
Imports Newtonsoft.Json

<JsonObjectAttribute> Public Class ImprintSettings

#Region "Properties Modif. 06/30/2022"
    ' Added new properties (06/30/2022)
    <JsonProperty> Public Shared Property SqlServerName As String
    <JsonProperty> Public Shared Property SqlDatabaseName As String
    ''' <summary>
    ''' Holds the password as a string in the form the rest of the program stores it, not as a
    ''' connection string.
    ''' </summary>
    <JsonProperty> Public Shared Property EncryptSysPwd As String
    <JsonProperty> Public Shared Property TorsatraLicenseKey As String
#End Region

#Region "Properties Modif. 08/10/2023 (v. 23.1.6.1)"
    ' Added new properties (08/10/2023)
    <JsonProperty> Public Shared Property BarcodeType As String
#End Region

#Region "Properties Modif. 04/19/2024 (v. 23.1.10.2)"
    ' Added new properties (04/19/2024)
    <JsonProperty> Public Shared Property LastLicenseValidatedKeyMsgEncrypted As String
    ''' <summary>
    ''' Kept as a string rather than a date type, so any code reading it must turn it back into a
    ''' date itself.
    ''' </summary>
    <JsonProperty> Public Shared Property LastLicenseValidatedDateEncrypted As String
#End Region

End Class
