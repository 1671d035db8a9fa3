''' <summary>This exception is thrown when an attemp is made to open a TIFF image that lacks the MGWD data that a <b>Obdalor</b> project should have.</summary>
''' <remarks>MGWD is a code that stands for "SolreTix Document"</remarks>
Public Class TIFFImageLacksSerializedProjectMetadataException : Inherits Exception

End Class
