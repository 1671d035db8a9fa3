' Stand-in for Xheo.Licensing, a commercial licensing product that no registry here serves.
' It holds only what frmScribble names. There is no licence to be had here: the provider always
' refuses, and nothing (setting, file, date or call) makes it grant one.
Imports System.ComponentModel

Namespace Xheo.Licensing

    ''' <summary>A licence provider that refuses every request.</summary>
    Public Class ExtendedLicenseProvider
        Inherits LicenseProvider

        Public Overrides Function GetLicense(ByVal context As LicenseContext, ByVal type As Type, ByVal instance As Object, ByVal allowExceptions As Boolean) As License
            If allowExceptions Then
                Throw New LicenseException(type, instance, "No licence for " & type.FullName & " is installed on this machine.")
            End If
            Return Nothing
        End Function
    End Class

    ''' <summary>Names where a user may ask for help with licensing.</summary>
    <AttributeUsage(AttributeTargets.Class)> _
    Public Class LicenseHelpAttribute
        Inherits Attribute

        Public ReadOnly Company As String
        Public ReadOnly Email As String
        Public ReadOnly Url As String
        Public ReadOnly Phone As String

        Public Sub New(ByVal company As String, ByVal email As String, ByVal url As String, ByVal phone As String)
            Me.Company = company
            Me.Email = email
            Me.Url = url
            Me.Phone = phone
        End Sub
    End Class

End Namespace
