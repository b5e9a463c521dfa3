''' <summary>
''' Drives the main window as a user would: the mapping files lie where the program looks for them,
''' under the working folder, and each drawing is made in a folder of its own.
''' </summary>
Public Class MainFormTests
    Private ReadOnly mappingFolder As String = Path.Combine(Environment.CurrentDirectory, "c:", "NHWLDATA", "ACAD", "PDMS Mapping Files")
    Private ReadOnly drawingFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(mappingFolder)
        Directory.CreateDirectory(drawingFolder)
    End Sub

    Private Sub WriteMapping(name As String, ParamArray lines() As String)
        File.WriteAllLines(Path.Combine(mappingFolder, name), lines)
    End Sub

    ' Each entity is its group codes and values, separated by "|".
    Private Function WriteDrawing(name As String, ParamArray entities() As String) As String
        Dim fileName As String = Path.Combine(drawingFolder, name)
        File.WriteAllText(fileName, ("0|SECTION|2|ENTITIES|" & String.Join("|", entities) & "|0|ENDSEC|0|EOF").Replace("|", vbLf))
        Return fileName
    End Function

    ' The saved drawing's groups as "code value" lines.
    Private Function ReadSaved(fileName As String) As String
        Dim lines() As String = File.ReadAllLines(fileName)
        Return String.Join(vbLf, Enumerable.Range(0, lines.Length \ 2).Select(Function(i) lines(2 * i) & " " & lines(2 * i + 1)))
    End Function

    Private Function ShowMainForm(mappingFile As String) As MainForm
        Dim form As New MainForm()
        form.Show()
        form.lstMappingFiles.SelectedItem = mappingFile
        Return form
    End Function

    ' Clicks Convert and returns the log that the Results window shows.
    Private Function Convert(form As MainForm) As String
        form.butConvert.PerformClick()
        Dim results As Results = Application.OpenForms.OfType(Of Results)().Single()
        Dim log As String = results.txtResults.Text
        results.Close()
        form.Close()
        Return log
    End Function

    <Fact>
    Public Sub ConvertsOneDrawing()
        WriteMapping("one.txt", "PIPE,PIPE2 P-PIPE 1 DASHED", "EQUI E-EQUI 4 CONTINUOUS")
        Dim source As String = WriteDrawing("one.dxf", "0|LINE|8|PIPE|10|0|20|0", "0|CIRCLE|8|EQUI|40|2", "0|LINE|8|PIPE2")
        Dim form As MainForm = ShowMainForm("one.txt")
        form.CDwg.Checked = True
        form.lblFileName.Text = source

        Dim log As String = Convert(form)

        Dim saved As String = ReadSaved(Path.ChangeExtension(source, ".dwg"))
        Assert.Contains("0 LINE" & vbLf & "8 P-PIPE" & vbLf & "10 0", saved)
        Assert.Contains("0 CIRCLE" & vbLf & "8 E-EQUI", saved)
        Assert.Contains("0 LINE" & vbLf & "8 P-PIPE" & vbLf & "6 ByLayer", saved)
        Assert.Contains("0 LAYER" & vbLf & "2 P-PIPE" & vbLf & "70 0" & vbLf & "62 1" & vbLf & "6 DASHED", saved)
        Assert.StartsWith("Converting File: [one.dxf]", log)
        Assert.Contains("Processed (3) Entities", log)
        Assert.Contains("Saved File as [" & Path.ChangeExtension(source, ".dwg") & "]", log)
    End Sub
End Class
