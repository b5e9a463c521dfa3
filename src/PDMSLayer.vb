''' <summary>
''' Holds a layer name, a Short color number and a line-type string, all fixed by the constructor
''' and exposed through read-only properties, with no setters or checks on the values passed in.
''' </summary>
Public Class PDMSLayer
    Private sLayerName As String
    Private iColor As Short
    Private sLineType As String

    Sub New(sLN As String, iCN As Short, sLT As String)
        sLayerName = sLN
        iColor = iCN
        sLineType = sLT
    End Sub
    ReadOnly Property layername() As String
        Get
            layername = sLayerName
        End Get
    End Property
    ReadOnly Property linetype() As String
        Get
            linetype = sLineType
        End Get
    End Property
    ReadOnly Property color() As Short
        Get
            color = iColor
        End Get
    End Property
End Class
