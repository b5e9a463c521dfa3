''' <summary>
''' Drives the main window as a user would: the mapping files lie where the program looks for them,
''' under the working folder, and each drawing is made in a folder of its own.
''' </summary>
Public Class MainFormTests
    Private ReadOnly mappingFolder As String = Path.Combine(Environment.CurrentDirectory, "c:", "NHWLDATA", "ACAD", "PDMS Mapping Files")
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets an empty drawing folder of its
    ''' own, while the mapping folder is shared across tests.
    ''' </summary>
    Private ReadOnly drawingFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(mappingFolder)
        Directory.CreateDirectory(drawingFolder)
    End Sub

    ''' <summary>
    ''' Replaces any file of that name, so tests that share folder.txt each convert with their own
    ''' lines.
    ''' </summary>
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
        ' Single fails the test unless the click left exactly one Results window open; both
        ' windows are closed so no form remains for the next test.
        Dim results As Results = Application.OpenForms.OfType(Of Results)().Single()
        Dim log As String = results.txtResults.Text
        results.Close()
        form.Close()
        Return log
    End Function

    ' Clicks Convert and returns the text of the message box that it shows, closing that box.
    Private Function ConvertExpectingMessage(form As MainForm) As String
        ' The message box blocks PerformClick until it is closed, so a 100 ms timer ticking in its
        ' loop finds it by type name, reads its private msgbox_text field and closes it; message
        ' stays Nothing if no box shows.
        Dim message As String = Nothing
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(open) open.GetType().Name = "MessageBoxForm").ToList()
                    message = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)
                    box.Close()
                Next
            End Sub
        timer.Start()
        form.butConvert.PerformClick()
        timer.Dispose()
        Return message
    End Function

    <Fact>
    Public Sub StartListsMappingFilesAndSwitchesSource()
        WriteMapping("start.txt", "PIPE P-PIPE 1 DASHED")
        Dim form As New MainForm()
        form.Show()

        ' Compared as sorted sets against the folder's .txt files, which include those written by
        ' other tests.
        Assert.Equal(Directory.GetFiles(mappingFolder, "*.txt").Select(Function(name) Path.GetFileName(name)).OrderBy(Function(name) name),
                     form.lstMappingFiles.Items.Cast(Of String)().OrderBy(Function(name) name))
        Assert.Equal(0, form.lstMappingFiles.SelectedIndex)
        Assert.True(form.Folder.Checked)
        Assert.True(form.butSfolder.Visible And form.lblsfolder.Visible)
        Assert.False(form.butFile.Visible Or form.lblFileName.Visible)
        form.CDwg.Checked = True
        Assert.True(form.butFile.Visible And form.lblFileName.Visible)
        Assert.False(form.butSfolder.Visible Or form.lblsfolder.Visible)
        form.Folder.Checked = True
        Assert.True(form.butSfolder.Visible And form.lblsfolder.Visible)
        Assert.False(form.butFile.Visible Or form.lblFileName.Visible)
        form.Close()
    End Sub

    <Fact>
    Public Sub ConvertsOneDrawing()
        WriteMapping("one.txt", "PIPE,PIPE2 P-PIPE 1 DASHED", "EQUI E-EQUI 4 CONTINUOUS")
        ' PIPE,PIPE2 maps both layers to P-PIPE; the conversion's 6 ByLayer group is appended to
        ' an entity's own groups, so it follows 8 P-PIPE on the bare third LINE but 20 0 on the
        ' first.
        Dim source As String = WriteDrawing("one.dxf", "0|LINE|8|PIPE|10|0|20|0", "0|CIRCLE|8|EQUI|40|2", "0|LINE|8|PIPE2")
        Dim form As MainForm = ShowMainForm("one.txt")
        form.CDwg.Checked = True
        form.lblFileName.Text = source

        Dim log As String = Convert(form)

        ' The result lies beside the source with a .dwg extension, though the stub writes DXF text
        ' to it.
        Dim saved As String = ReadSaved(Path.ChangeExtension(source, ".dwg"))
        Assert.Contains("0 LINE" & vbLf & "8 P-PIPE" & vbLf & "10 0", saved)
        Assert.Contains("0 CIRCLE" & vbLf & "8 E-EQUI", saved)
        Assert.Contains("0 LINE" & vbLf & "8 P-PIPE" & vbLf & "6 ByLayer", saved)
        Assert.StartsWith("Converting File: [one.dxf]", log)
        Assert.Contains("Processed (3) Entities", log)
        Assert.Contains("Saved File as [" & Path.ChangeExtension(source, ".dwg") & "]", log)
    End Sub

    <Fact>
    Public Sub ConvertsEveryDrawingOfAFolder()
        WriteMapping("folder.txt", "PIPE P-PIPE 1 DASHED")
        WriteDrawing("a.dxf", "0|LINE|8|PIPE")
        WriteDrawing("b.dxf", "0|CIRCLE|8|PIPE")
        Dim form As MainForm = ShowMainForm("folder.txt")
        form.lblsfolder.Text = drawingFolder

        Dim log As String = Convert(form)

        Assert.Contains("0 LINE" & vbLf & "8 P-PIPE", ReadSaved(Path.Combine(drawingFolder, "a.dwg")))
        Assert.Contains("0 CIRCLE" & vbLf & "8 P-PIPE", ReadSaved(Path.Combine(drawingFolder, "b.dwg")))
        Assert.Contains("Converting File: [a.dxf]", log)
        Assert.Contains("Converting File: [b.dxf]", log)
        ' Split yields one piece more than there are markers, so this counts one log per drawing.
        Assert.Equal(2, log.Split({"** End of Log"}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub MappingFileErrorsStopTheConversion()
        ' The first mapping line is a $ comment that must go unreported; the third lacks a field,
        ' the fourth repeats PIPE and the fifth gives red as its colour.
        WriteMapping("errors.txt", "$ a comment", "PIPE P-PIPE 1 DASHED", "EQUI E-EQUI 4", "STEEL,PIPE S-STEEL 2 HIDDEN", "CABLE C-CABLE red DASHED")
        Dim source As String = WriteDrawing("errors.dxf", "0|LINE|8|PIPE")
        Dim form As MainForm = ShowMainForm("errors.txt")
        form.CDwg.Checked = True
        form.lblFileName.Text = source

        Dim message As String = ConvertExpectingMessage(form)
        Assert.Contains("Invalid Number of Elements on Line No. 3" & vbCrLf, message)
        Assert.Contains("You Can Only List a PDMS Layer[PIPE] One Time. Duplicate Found Line No. 4", message)
        Assert.DoesNotContain("Line No. 1" & vbCrLf, message)
        Assert.Contains("Invalid Color Number on Line No. 5" & vbCrLf, ConvertExpectingMessage(form))

        form.lstMappingFiles.SelectedIndex = -1
        Assert.Equal("You Must Have at Least 1 PDMSLayerMap File!", ConvertExpectingMessage(form))
        ' None of the refused clicks may write a .dwg or open a Results window.
        Assert.False(File.Exists(Path.ChangeExtension(source, ".dwg")))
        Assert.Empty(Application.OpenForms.OfType(Of Results)())
        form.Close()
    End Sub

    <Fact>
    Public Sub InvalidSourceIsReported()
        WriteMapping("folder.txt", "PIPE P-PIPE 1 DASHED")
        Dim form As MainForm = ShowMainForm("folder.txt")
        form.lblsfolder.Text = Path.Combine(drawingFolder, "missing")

        Assert.Equal("Invalid Source Folder Selected!", ConvertExpectingMessage(form))
        Assert.True(form.Visible)
        form.CDwg.Checked = True
        ' The file label was never set, so the message quotes its ??? text.
        Assert.Equal("Unable to Open File '???'!", ConvertExpectingMessage(form))
        Assert.True(form.Visible)
        form.Close()
    End Sub

    <Fact>
    Public Sub ConversionRules()
        WriteMapping("rules.txt", "PIPE P-PIPE 300 DASHED", "EQUI E-EQUI 4 NOSUCH", "TEXT T-TEXT 2 CONTINUOUS")
        Dim source As String = WriteDrawing("rules.dxf", "0|LINE|8|PIPE", "0|LINE|8|EQUI",
                                            "0|TEXT|8|TEXT|1|NHWLPLOTSCALE:254|7|Standard|41|1", "0|TEXT|8|TEXT|1|NHWLPLOTSCALE:N/A",
                                            "0|LWPOLYLINE|8|PIPE|43|2|10|0|20|0", "0|POLYLINE|8|PIPE|0|VERTEX|8|PIPE|0|SEQEND",
                                            "0|LINE|8|ODD", "0|LINE|8|ODD", "0|LINE|8|ODD")
        Dim form As MainForm = ShowMainForm("rules.txt")
        form.CDwg.Checked = True
        form.lblFileName.Text = source

        Dim log As String = Convert(form)

        Dim saved As String = ReadSaved(Path.ChangeExtension(source, ".dwg"))
        ' Colour 300 is logged as bad, yet P-PIPE is written with colour 3; NOSUCH falls back to
        ' CONTINUOUS.
        Assert.Contains("Layer ""P-PIPE"" Has Bad Color Number (300)!", log)
        Assert.Contains("2 P-PIPE" & vbLf & "70 0" & vbLf & "62 3" & vbLf & "6 DASHED", saved)
        Assert.Contains("2 E-EQUI" & vbLf & "70 0" & vbLf & "62 4" & vbLf & "6 CONTINUOUS", saved)
        ' The plot scale of 10 reaches the header as DIMSCALE 10 and LTSCALE 50; the scale command
        ' survives only as the stub's 999 comment.
        Assert.Contains("Set PlotScale to 10", log)
        Assert.Contains("Scaled Drawing Entites by:10", log)
        Assert.Contains("9 $DIMSCALE" & vbLf & "40 10", saved)
        Assert.Contains("9 $LTSCALE" & vbLf & "40 50", saved)
        Assert.Contains("999 (command ""scale"" ""all"" """" ""0,0"" 10)", saved)
        Assert.Contains("Found 3 Entities on Unkown PDMS Layer ""ODD""", log)
        Assert.Equal(3, saved.Split({"0 LINE" & vbLf & "8 ODD"}, StringSplitOptions.None).Length - 1)
        ' The style record is named SIMPLEX while the text says Simplex, which the stub's
        ' case-insensitive table accepts as the same style.
        Assert.Contains("8 T-TEXT" & vbLf & "1 NHWLPLOTSCALE:254" & vbLf & "7 Simplex" & vbLf & "41 0.7", saved)
        Assert.Contains("2 SIMPLEX" & vbLf & "70 0" & vbLf & "40 0" & vbLf & "41 1" & vbLf & "3 simplex.shx", saved)
        ' Widths become 0: the LWPOLYLINE's 43 2 is overwritten in place, while the POLYLINE gets
        ' a new 43 after its new 6 ByLayer, ahead of its VERTEX record.
        Assert.Contains("0 LWPOLYLINE" & vbLf & "8 P-PIPE" & vbLf & "43 0", saved)
        Assert.Contains("0 POLYLINE" & vbLf & "8 P-PIPE" & vbLf & "6 ByLayer" & vbLf & "43 0", saved)
    End Sub
End Class
