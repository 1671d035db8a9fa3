Namespace TIFF
''' <summary>
''' This class provides methods for modifying an existing TIFF
''' </summary>
''' <remarks></remarks>
Public Class TIFFSplicer
    Inherits TIFFParser

    ''' <summary>
    ''' Initializes a TIFFSplicer with a TIFF stored in a stream
    ''' </summary>
    ''' <param name="Data">Should be a stream containing a valid TIFF.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Data As System.IO.Stream)
        MyBase.New(New System.IO.BinaryReader(Data))
    End Sub

    ''' <summary>
    ''' Initializes a TIFFSplicer with a TIFF stored in a file
    ''' </summary>
    ''' <param name="Filename">Name of file containing a valid TIFF</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Filename As String)
        ' FileMode.Open needs an existing file. The stream is opened for reading and writing and
        ' stays open, since SpliceData writes to it.
        MyBase.New(New System.IO.BinaryReader(New System.IO.FileStream(Filename, IO.FileMode.Open)))
    End Sub

    ''' <summary>
    ''' Splices binary data into the TIFF and associates with it with the specified ID
    ''' </summary>
    ''' <param name="spliceData">Data to be inserted into the TIFF</param>
    ''' <param name="id">ID to be associated with spliceData</param>
    ''' <remarks></remarks>
    Public Sub SpliceData(ByVal spliceData() As Byte, ByVal id As Short)
        'Create a directory entry with a pointer to the specified Splice Data
        Dim spliceDataLength As New DirectoryEntry(254, IFDTypes.Long, BitConverter.GetBytes(1), 1)
        ' spliceData of 4 bytes or fewer is stored inline in the entry, and WriteValue then writes
        ' nothing.
        Dim spliceDataEntry As New DirectoryEntry(id, IFDTypes.Undefined, spliceData)
        'Create a new IFD enry containing only out directory entry
        Dim newIFD As New IFDEntry(New DirectoryEntry() {spliceDataLength, spliceDataEntry})
        'Get the last IFDEntry
        Dim IFDs() As IFDEntry = ReadIFDEntries()
        ' ReadIFDEntries always returns at least one IFD, so this element exists.
        Dim lastIFD As IFDEntry = _
            IFDs(IFDs.GetUpperBound(0))
        'Write our populated IFD somewhere into the stream
        newIFD.Write(Data.BaseStream)
        'Set out new IFD's offset in the last IFD
        lastIFD.NextIFDOffset = newIFD.Offset
        'Point the last IFD at out new IFD

        lastIFD.WriteIFDOffset(Data.BaseStream)
        ' Must follow newIFD.Write. It patches the value field at the Offset assigned there and
        ' appends the data after the new IFD.
        spliceDataEntry.WriteValue(Data.BaseStream)
    End Sub

End Class
End Namespace
