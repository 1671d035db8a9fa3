Imports System.Runtime.Serialization
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Runtime.InteropServices

''' <summary>Represents a page in the <see>Obdalor.Drawing.Notebook</see>. Can contain <b>Ink</b> and multiple text representations.</summary>
<Serializable()> Public Class Notepage : Implements ISerializable
#Region " New "
    ''' <summary>
    ''' A new page always has an Ink object, which GetObjectData relies on.
    ''' </summary>
    Public Sub New()
        _Name = New MultipleInput
        _Ink = New Microsoft.Ink.Ink
    End Sub
#Region " Deserializing Constructor "
    ''' <summary>
    ''' Ink is always read because GetObjectData always writes it. The bytes are loaded into a
    ''' fresh Ink.
    ''' </summary>
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        _Name = info.GetValue("Name", GetType(MultipleInput))
        _RecognizedText = info.GetValue("Recognized", GetType(String))
        _RecognizedTextAvailable = info.GetValue("RecognizedAvailable", GetType(Boolean))
        _Ink = New Microsoft.Ink.Ink
        Ink.Load(info.GetValue("Ink", GetType(Byte())))
    End Sub
#End Region
#End Region
#Region " Properties "
    ''' <summary>Indicates that recognized text is available.</summary>
    ''' <remarks>This variable is automatically updated by <see cref="RecognizedText"/>.</remarks>
    ''' <seealso cref="RecognizedText"/>
    Public Property RecognizedTextAvailable() As Boolean
        Get
            Return _RecognizedTextAvailable
        End Get
        Set(ByVal value As Boolean)
            ' Can be set directly, independently of RecognizedText.
            _RecognizedTextAvailable = value
        End Set
    End Property
    Private _RecognizedTextAvailable As Boolean
    ''' <summary>Indicates the text that has been recognized from the <see>Ink</see> object.</summary>
    ''' <remarks>This property updates <see cref="RecognizedTextAvailable"/>.</remarks>
    ''' <seealso cref="RecognizedTextAvailable"/>
    Public Property RecognizedText() As String
        Get
            Return _RecognizedText
        End Get
        Set(ByVal value As String)
            _RecognizedText = value
            ' Only turns the flag on. Setting "" or Nothing leaves it as it was, so clearing
            ' the text does not reset it.
            If value <> "" Then RecognizedTextAvailable = True
        End Set
    End Property
    Private _RecognizedText As String
    ''' <summary><see>MultipleInput</see> for the text representing this Notepage in the table of contents.</summary>
    ReadOnly Property Name() As MultipleInput
        Get
            Return _Name
        End Get
    End Property
    Private _Name As MultipleInput
    ''' <summary>A <see cref="Microsoft.Ink.Ink">Microsoft Ink</see> object representing the handwritten ink.</summary>
    ''' <example>This sample show how to set the Ink for the Notepage.
    ''' <code>
    ''' Dim MyStrokes = Me.InkOverlay.Ink.Strokes
    ''' Dim MyNotepage As New Notepage
    ''' MyNotepage.Ink.AddStrokes(MyStrokes)</code>
    ''' </example>
    Property Ink() As Microsoft.Ink.Ink
        Get
            Return _Ink
        End Get
        Set(ByVal Value As Microsoft.Ink.Ink)
            ' Ink must not be set to Nothing while the page can still be serialized, because
            ' GetObjectData calls Ink.Save.
            _Ink = Value
        End Set
    End Property
    Private _Ink As Microsoft.Ink.Ink
#End Region
#Region " Methods "
#Region " Serializer "
    Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        info.AddValue("Name", _Name, GetType(MultipleInput))
        info.AddValue("Recognized", _RecognizedText, GetType(String))
        info.AddValue("RecognizedAvailable", _RecognizedTextAvailable, GetType(Boolean))
        ' Saved as Ink Serialized Format bytes, matching the Load call in the deserializing
        ' constructor.
        Dim InkBuffer As Byte() = Ink.Save(Microsoft.Ink.PersistenceFormat.InkSerializedFormat)
        info.AddValue("Ink", InkBuffer, GetType(System.Byte()))
    End Sub
#End Region
#End Region
End Class
