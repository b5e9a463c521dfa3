' Stand-in for AutoCAD's automation interface (AutoCAD is not on these machines): the session, its
' documents and selection sets. A document is read from a DXF file and saved as DXF text.
Imports System.Globalization
Imports System.IO
Imports Autodesk.AutoCAD.Interop.Common

Public Class AcadApplication
    Public Property Visible As Boolean
    Public Property ActiveDocument As AcadDocument
    Public ReadOnly Property Documents As AcadDocuments

    Public Sub New()
        Documents = New AcadDocuments(Me)
    End Sub

    Public Sub ZoomExtents()
        ' There is no view to zoom.
    End Sub

    Public Sub Quit()
        For Each document As AcadDocument In Documents.ToArray()
            document.Close(False)
        Next
    End Sub
End Class

Public Class AcadDocuments
    Inherits List(Of AcadDocument)
    Private ReadOnly application As AcadApplication

    Friend Sub New(application As AcadApplication)
        Me.application = application
    End Sub

    ''' <summary>
    ''' ReadOnly is ignored in this stub; AutoCAD opens the drawing read-only when it is True.
    ''' </summary>
    Public Function Open(Name As String, Optional [ReadOnly] As Boolean = False) As AcadDocument
        Dim document As New AcadDocument(application, Name)
        Add(document)
        application.ActiveDocument = document
        Return document
    End Function
End Class

Public Class AcadDocument
    Private ReadOnly application As AcadApplication
    Public ReadOnly Property FullName As String
    Public ReadOnly Property Layers As New AcadTable(Of AcadLayer)
    Public ReadOnly Property Linetypes As New AcadLineTypes
    Public ReadOnly Property TextStyles As New AcadTable(Of AcadTextStyle)
    Public ReadOnly Property SelectionSets As New AcadTable(Of AcadSelectionSet)
    Friend ReadOnly Entities As New List(Of AcadEntity)
    Private ReadOnly variables As New Dictionary(Of String, Object)
    Private ReadOnly commands As New List(Of String)

    ''' <summary>
    ''' Reads the DXF file: layers and linetypes from TABLES, every entity of ENTITIES with its groups.
    ''' </summary>
    Friend Sub New(application As AcadApplication, fileName As String)
        Me.application = application
        FullName = fileName
        Layers.Document = Me
        Linetypes.Document = Me
        TextStyles.Document = Me
        SelectionSets.Document = Me
        For Each name As String In {"Continuous", "ByLayer", "ByBlock"}
            Linetypes.Add(name)
        Next
        Layers.Add("0")
        TextStyles.Add("Standard")
        Dim lines() As String = File.ReadAllLines(fileName)
        Dim section As String = "", record As String = ""
        Dim layer As AcadLayer = Nothing, entity As AcadEntity = Nothing
        For i As Integer = 0 To lines.Length - 2 Step 2
            Dim code As String = lines(i).Trim(), value As String = lines(i + 1).Trim()
            If code = "0" Then
                record = value
                If value = "ENDSEC" Then
                    section = ""
                    entity = Nothing
                ElseIf section = "ENTITIES" AndAlso Not (TypeOf entity Is AcadPolyline AndAlso (value = "VERTEX" OrElse value = "SEQEND")) Then
                    entity = AcadEntity.Create(Me, value)
                    Entities.Add(entity)
                End If
            ElseIf record = "SECTION" AndAlso code = "2" Then
                section = value
            ElseIf section = "TABLES" AndAlso record = "LAYER" Then
                If code = "2" Then layer = Layers.Add(value)
                If code = "62" Then layer.color = CInt(value)
                If code = "6" Then layer.linetypeName = value
            ElseIf section = "TABLES" AndAlso record = "LTYPE" AndAlso code = "2" Then
                Linetypes.Add(value)
            End If
            If entity IsNot Nothing Then entity.Groups.Add({code, value})
        Next
        For Each item As AcadEntity In Entities
            Layers.Add(item.Layer)
        Next
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return FullName.Substring(FullName.LastIndexOfAny({"\"c, "/"c}) + 1)
        End Get
    End Property

    ''' <summary>
    ''' Any name and value are kept in this stub; AutoCAD raises an error for a system variable it
    ''' does not know.
    ''' </summary>
    Public Sub SetVariable(Name As String, Value As Object)
        variables(Name.ToUpperInvariant()) = Value
    End Sub

    Public Sub SendCommand(Command As String)
        ' Recorded only: the stand-in evaluates no AutoLISP.
        commands.Add(Command.Trim())
    End Sub

    ''' <summary>
    ''' Removes the layers that no entity is on, but 0, and the text styles that no text uses, but Standard.
    ''' </summary>
    Public Sub PurgeAll()
        ' AutoCAD's PurgeAll also removes unused linetypes, blocks and other unreferenced named
        ' objects; this stub keeps them.
        For Each layer As AcadLayer In Layers.ToArray()
            If layer.Name <> "0" AndAlso Not Entities.Exists(Function(e) Layers.Comparer.Equals(e.Layer, layer.Name)) Then Layers.Remove(layer)
        Next
        For Each style As AcadTextStyle In TextStyles.ToArray()
            If Not TextStyles.Comparer.Equals(style.Name, "Standard") AndAlso
                Not Entities.Exists(Function(e) TypeOf e Is AcadText AndAlso TextStyles.Comparer.Equals(CType(e, AcadText).StyleName, style.Name)) Then
                TextStyles.Remove(style)
            End If
        Next
    End Sub

    ''' <summary>
    ''' No DWG writer is at hand, so the drawing is written to the path as DXF text; commands sent
    ''' become 999 comments.
    ''' </summary>
    Public Sub SaveAs(FullFileName As String, SaveAsType As AcSaveAsType)
        Dim output As New List(Of String)
        For Each command As String In commands
            output.AddRange({"999", command})
        Next
        output.AddRange({"0", "SECTION", "2", "HEADER"})
        For Each variable As KeyValuePair(Of String, Object) In variables
            output.AddRange({"9", "$" & variable.Key, "40", Number(variable.Value)})
        Next
        output.AddRange({"0", "ENDSEC", "0", "SECTION", "2", "TABLES"})
        WriteTable(output, "LTYPE", Linetypes, Function(linetype) New String() {})
        WriteTable(output, "LAYER", Layers, Function(layer) {"62", layer.color.ToString(), "6", layer.Linetype})
        WriteTable(output, "STYLE", TextStyles, Function(style) {"40", Number(style.Height), "41", Number(style.Width), "3", style.fontFile})
        output.AddRange({"0", "ENDSEC", "0", "SECTION", "2", "ENTITIES"})
        For Each entity As AcadEntity In Entities
            For Each group As String() In entity.Groups
                output.AddRange(group)
            Next
        Next
        output.AddRange({"0", "ENDSEC", "0", "EOF"})
        File.WriteAllLines(FullFileName, output)
    End Sub

    Private Shared Sub WriteTable(Of T As {AcadObject, New})(output As List(Of String), name As String, table As AcadTable(Of T), groups As Func(Of T, String()))
        output.AddRange({"0", "TABLE", "2", name, "70", table.Count.ToString()})
        For Each record As T In table
            output.AddRange({"0", name, "2", record.Name, "70", "0"})
            output.AddRange(groups(record))
        Next
        output.AddRange({"0", "ENDTAB"})
    End Sub

    Friend Shared Function Number(value As Object) As String
        Return CDbl(value).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' SaveChanges is ignored in this stub and nothing is written; AutoCAD saves the drawing before
    ''' closing when it is True.
    ''' </summary>
    Public Sub Close(SaveChanges As Boolean)
        application.Documents.Remove(Me)
        If application.ActiveDocument Is Me Then application.ActiveDocument = application.Documents.LastOrDefault()
    End Sub
End Class

Public Class AcadSelectionSet
    Inherits AcadObject
    Implements IEnumerable
    Private ReadOnly selected As New List(Of AcadEntity)

    Public Sub [Select](Mode As AcSelect)
        selected.Clear()
        selected.AddRange(Document.Entities)
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return selected.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return selected.GetEnumerator()
    End Function
End Class
