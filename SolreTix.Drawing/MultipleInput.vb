' Holds one input as ink, as text, or as both, with InputType recording which parts are present.
' GetObjectData writes "Input Type" first and then only the parts that type covers. The
' deserializing constructor reads the type first and then the same keys, so both sides must agree
' on key names and on which type carries which part. Ink is stored as a byte array in Ink
' Serialized Format and rebuilt into a new Ink object with Load.
Imports System.Runtime.Serialization
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Runtime.InteropServices

''' <summary>Contains <see cref="String"/>, <see cref="System.Drawing.Bitmap"/>, <see cref="Microsoft.Ink.Stroke"/>, and image captures.</summary>
<Serializable()> Public Class MultipleInput : Implements ISerializable
#Region " New "
    ''' <summary>Indicates what data is present in the object.</summary>
    ''' <remarks><b>InkOnly</b>: Parameters <see>Ink</see> is set, and <see>Text</see> is <b>Nothing</b>.
    ''' <br /><b>TextOnly</b>: Parameters <see>Ink</see> is <b>Nothing</b>, and <see>Text</see> is set.
    ''' <br /><b>InkWithRecognizedText</b>: Both <see>Ink</see> and <see>Text</see> are set.</remarks>
    ''' <overloads>Both parameters are set with this call.</overloads>
    Public Overridable Property InputType() As InputTypes
        Get
            Return _InputType
        End Get
        Set(ByVal Value As InputTypes)
            _InputType = Value
        End Set
    End Property
    Private _InputType As InputTypes
    ''' <summary>
    ''' Other (-1) covers neither part, so serialization writes and reads only the type for it.
    ''' </summary>
    Public Enum InputTypes
        Other = -1
        TextOnly
        InkOnly
        InkWithRecognizedText
    End Enum
    Public Overridable Property Ink() As Microsoft.Ink.Ink
        Get
            Return _Ink
        End Get
        Set(ByVal Value As Microsoft.Ink.Ink)
            _Ink = Value
        End Set
    End Property
    Private _Ink As Microsoft.Ink.Ink
    Public Overridable Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal Value As String)
            _Text = Value
        End Set
    End Property
    Private _Text As String
#Region " Deserializing Constructor "
    ''' <summary>
    ''' A new instance reports TextOnly, because that is the enum's 0 value, while Ink and Text are
    ''' both Nothing.
    ''' </summary>
    Public Sub New()
    End Sub
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' The type must be read first, because it decides which of the "Ink" and "Text" keys exist
        ' in the stream.
        _InputType = info.GetValue("Input Type", GetType(InputTypes))
        If Me.InputType = InputTypes.InkOnly Or Me.InputType = InputTypes.InkWithRecognizedText Then
            Dim InkBuffer As Byte() = info.GetValue("Ink", GetType(Byte()))
            ' A fresh Ink object is created before Load, because Load fills an existing instance
            ' from the saved bytes.
            Me.Ink = New Microsoft.Ink.Ink
            Me.Ink.Load(InkBuffer)
        End If
        If Me.InputType = InputTypes.TextOnly Or Me.InputType = InputTypes.InkWithRecognizedText Then
            _Text = info.GetValue("Text", GetType(String))
        End If
    End Sub
#End Region
#End Region
#Region " Methods "
#Region " Settings "
#End Region
#End Region
#Region " Interfaces "
#Region " Serializable "
    Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        info.AddValue("Input Type", _InputType, GetType(InputTypes))
        ' For the InkOnly and InkWithRecognizedText types, Ink must already be set, since Save is
        ' called on it directly.
        If Me.InputType = InputTypes.InkOnly Or Me.InputType = InputTypes.InkWithRecognizedText Then
            Dim InkBuffer As Byte() = _Ink.Save(Microsoft.Ink.PersistenceFormat.InkSerializedFormat)
            info.AddValue("Ink", InkBuffer, GetType(Byte()))
        End If
        ' Text is written for TextOnly and InkWithRecognizedText, which are exactly the types the
        ' constructor reads it for.
        If Me.InputType = InputTypes.InkWithRecognizedText Or Me.InputType = InputTypes.TextOnly Then
            info.AddValue("Text", _Text, GetType(String))
        End If
    End Sub
#End Region
#End Region
End Class
