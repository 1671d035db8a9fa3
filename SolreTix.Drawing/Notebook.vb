' Wraps a single Noteboards collection and serializes it under the one key "Noteboards". The
' private deserializing constructor reads that same key, so renaming it on either side breaks
' reading data written with the other.
Imports System.Runtime.Serialization
Imports System.Drawing.Imaging
Imports System.Drawing

''' <summary>Contains all <see>Noteboard</see>s.
''' </summary>
<Serializable()> Public Class Notebook : Implements ISerializable
#Region " New "
    Public Sub New()
        _Noteboards = New Noteboards
    End Sub
#Region " Deserializing Constructor "
    ''' <summary>
    ''' Private, so only the serialization formatter reaches it; code creates a Notebook through the
    ''' public constructor, which starts with an empty collection.
    ''' </summary>
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        _Noteboards = info.GetValue("Noteboards", GetType(Noteboards))
    End Sub
#End Region
#End Region
#Region " Properties "
    ''' <summary>The <see>Noteboards</see> contained within the <see>Notebook</see>.</summary>
    ReadOnly Property Noteboards() As Noteboards
        Get
            Return _Noteboards
        End Get
    End Property
    Private _Noteboards As Noteboards
#End Region
#Region " Methods "
#Region " Serializer "
    Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        info.AddValue("Noteboards", _Noteboards, GetType(Noteboards))
    End Sub
#End Region
#End Region
End Class
