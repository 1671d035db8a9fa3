''' <summary>A collection containing <see cref="Layer"/>'s.</summary>
<Serializable()> Public NotInheritable Class Layers : Inherits ArrayList
    Public Overloads Function Add(ByVal Layer As Layer) As Integer
        Return MyBase.Add(Layer)
    End Function
    ''' <summary>
    ''' CType casts the stored item on every read, so a non-Layer added through the base ArrayList
    ''' members throws InvalidCastException here.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As Layer
        Get
            Return CType(MyBase.Item(Index), Layer)
        End Get
    End Property
    Public Overloads Sub Remove(ByVal Layer As Layer)
        MyBase.Remove(Layer)
    End Sub
End Class
