' Stand-in for AutoCAD's automation interface (AutoCAD is not on these machines): the named tables,
' their records and the entities of a drawing, each entity kept as the DXF groups it was read with.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.IO

Namespace Common
    Public Enum AcSelect
        acSelectionSetAll
    End Enum

    Public Enum AcSaveAsType
        ac2007_dwg
    End Enum

    Public Class AcadObject
        Public Property Name As String
        Friend Document As AcadDocument
    End Class

    ''' <summary>
    ''' Records by name, ignoring case: Item throws where there is none; Add returns the one that is there.
    ''' </summary>
    Public Class AcadTable(Of T As {AcadObject, New})
        Inherits KeyedCollection(Of String, T)
        Friend Document As AcadDocument

        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Protected Overrides Function GetKeyForItem(record As T) As String
            Return record.Name
        End Function

        Public Overloads Function Add(Name As String) As T
            If Contains(Name) Then Return Item(Name)
            Dim record As New T With {.Name = Name, .Document = Document}
            Add(record)
            Return record
        End Function
    End Class

    Public Class AcadLineType
        Inherits AcadObject
    End Class

    Public Class AcadLineTypes
        Inherits AcadTable(Of AcadLineType)

        ''' <summary>
        ''' Loads the linetype whose "*NAME," header the .lin file in the program's folder holds.
        ''' </summary>
        Public Sub Load(Name As String, FileName As String)
            Dim header As String = "*" & Name & ","
            If Not File.ReadLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, FileName)).Any(Function(line) line.StartsWith(header, StringComparison.OrdinalIgnoreCase)) Then
                Throw New ArgumentException("Linetype " & Name & " is not in " & FileName)
            End If
            ' Loading a linetype that is already in the table only returns it in this stub;
            ' AutoCAD raises an error when a loaded linetype is loaded again.
            Add(Name)
        End Sub
    End Class

    Public Class AcadLayer
        Inherits AcadObject
        Public Property color As Integer = 7
        Friend linetypeName As String = "Continuous"

        Public Property Linetype As String
            Get
                Return linetypeName
            End Get
            Set(value As String)
                If Not Document.Linetypes.Contains(value) Then Throw New ArgumentException("Linetype " & value & " is not loaded")
                linetypeName = value
            End Set
        End Property
    End Class

    Public Class AcadTextStyle
        Inherits AcadObject
        Public Property fontFile As String = "txt"
        Public Property Height As Double
        Public Property Width As Double = 1
    End Class

    Public Class AcadEntity
        Friend Document As AcadDocument
        Friend ReadOnly Groups As New List(Of String())

        ''' <summary>
        ''' Every type but TEXT, LWPOLYLINE and POLYLINE comes back as a plain AcadEntity in this
        ''' stub, while AutoCAD gives each entity type its own class, such as AcadLine.
        ''' </summary>
        Friend Shared Function Create(document As AcadDocument, type As String) As AcadEntity
            Dim entity As AcadEntity
            Select Case type
                Case "TEXT" : entity = New AcadText
                Case "LWPOLYLINE" : entity = New AcadLWPolyline
                Case "POLYLINE" : entity = New AcadPolyline
                Case Else : entity = New AcadEntity
            End Select
            entity.Document = document
            Return entity
        End Function

        ' The entity's own groups end where a VERTEX or SEQEND record that belongs to it starts.
        Private Function OwnCount() As Integer
            Dim index As Integer = Groups.FindIndex(1, Function(group) group(0) = "0")
            Return If(index < 0, Groups.Count, index)
        End Function

        Friend Function GetGroup(code As String, defaultValue As String) As String
            Dim index As Integer = Groups.FindIndex(0, OwnCount(), Function(group) group(0) = code)
            Return If(index < 0, defaultValue, Groups(index)(1))
        End Function

        Friend Sub SetGroup(code As String, value As String)
            Dim own As Integer = OwnCount()
            Dim index As Integer = Groups.FindIndex(0, own, Function(group) group(0) = code)
            If index < 0 Then Groups.Insert(own, {code, value}) Else Groups(index)(1) = value
        End Sub

        Public Property Layer As String
            Get
                Return GetGroup("8", "0")
            End Get
            Set(value As String)
                If Not Document.Layers.Contains(value) Then Throw New ArgumentException("Layer " & value & " does not exist")
                SetGroup("8", value)
                ' A polyline's VERTEX and SEQEND records move with it.
                Groups.FindAll(Function(group) group(0) = "8").ForEach(Sub(group) group(1) = value)
            End Set
        End Property

        Public Property Linetype As String
            Get
                Return GetGroup("6", "ByLayer")
            End Get
            Set(value As String)
                SetGroup("6", value)
            End Set
        End Property
    End Class

    Public Class AcadText
        Inherits AcadEntity

        Public Property StyleName As String
            Get
                Return GetGroup("7", "Standard")
            End Get
            Set(value As String)
                If Not Document.TextStyles.Contains(value) Then Throw New ArgumentException("Text style " & value & " does not exist")
                SetGroup("7", value)
            End Set
        End Property

        Public Property ScaleFactor As Double
            Get
                Return Double.Parse(GetGroup("41", "1"), CultureInfo.InvariantCulture)
            End Get
            Set(value As Double)
                SetGroup("41", AcadDocument.Number(value))
            End Set
        End Property

        ''' <summary>
        ''' TextString can only be read in this stub; AutoCAD's AcadText lets it be set as well.
        ''' </summary>
        Public ReadOnly Property TextString As String
            Get
                Return GetGroup("1", "")
            End Get
        End Property
    End Class

    Public Class AcadPolyline
        Inherits AcadEntity

        Public Property ConstantWidth As Double
            Get
                Return Double.Parse(GetGroup("43", "0"), CultureInfo.InvariantCulture)
            End Get
            Set(value As Double)
                SetGroup("43", AcadDocument.Number(value))
            End Set
        End Property
    End Class

    ''' <summary>
    ''' In this stub an AcadLWPolyline is also an AcadPolyline, so a TypeOf test for AcadPolyline
    ''' matches both; in AutoCAD the two are separate entity types.
    ''' </summary>
    Public Class AcadLWPolyline
        Inherits AcadPolyline
    End Class
End Namespace
