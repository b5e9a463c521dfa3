''' <summary>
''' Pairs a layer name with a tally that starts at zero and rises by one on each Add call; both
''' values are read-only properties, so only Add changes the count.
''' </summary>
Public Class BadLayer
    Private slayername As String
    Private icount As Integer = 0
    Sub New(sLN As String)
        slayername = sLN
        icount = 0
    End Sub
    ReadOnly Property layername() As String
        Get
            layername = slayername
        End Get
    End Property
    ReadOnly Property count() As Integer
        Get
            count = icount
        End Get
    End Property
    Sub Add()
        icount += 1
    End Sub
End Class
