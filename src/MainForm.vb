Imports System.IO
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Public Class MainForm
    ''' <summary>
    ''' Holds the session started by StartAutoCADSession; butConvert_Click tests it for Nothing
    ''' before any drawing is opened.
    ''' </summary>
    Public AcadApp As AcadApplication
    ''' <summary>
    ''' Keyed by PDMS layer name, with PDMSLayer values; one PDMSLayer object can be stored under
    ''' several keys when a mapping line lists several names.
    ''' </summary>
    Dim colNHWLPDMSLayers As New Collection
    ''' <summary>
    ''' Opens a session of AutoCAD
    ''' </summary>
    Public Sub StartAutoCADSession()
        ' On failure AcadApp is left as Nothing, which is the only signal the caller receives.
        Try
            ' Start an AutoCAD session
            AcadApp = New AcadApplication
            AcadApp.Visible = False
        Catch ex As Exception
            AcadApp = Nothing
        End Try
    End Sub

    Public ReadOnly Property ThisDrawing() As Autodesk.AutoCAD.Interop.AcadDocument
        Get
            ' DoDrawing and its helpers rely on the drawing just opened being the active one.
            Return AcadApp.ActiveDocument
        End Get
    End Property
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Folder.Checked = True
    End Sub

    Private Sub CDwg_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CDwg.CheckedChanged
        SetForm()
    End Sub
    Private Sub SetForm()
        ' Only CDwg is read, so the Folder box's handler also works: one mode shows the
        ' single-file controls and any other state shows the folder controls.
        If CDwg.Checked Then
            Me.lblFileName.Visible = True
            Me.butFile.Visible = True
            Me.butSfolder.Visible = False
            Me.lblsfolder.Visible = False
        Else
            Me.lblFileName.Visible = False
            Me.butFile.Visible = False
            butSfolder.Visible = True
            lblsfolder.Visible = True
        End If
    End Sub
    Private Sub Folder_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Folder.CheckedChanged
        SetForm()
    End Sub

    Private Sub butSfolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butSfolder.Click
        If lblsfolder.Text = "" Then
            FolderBrowser.SelectedPath = "C:\dxfs"
        Else
            FolderBrowser.SelectedPath = lblsfolder.Text
        End If
        ' The dialog result is not checked, so whatever path the dialog holds on return, including
        ' after a cancel, becomes the label text.
        FolderBrowser.ShowDialog()
        Me.lblsfolder.Text = FolderBrowser.SelectedPath

    End Sub
    ''' <summary>
    ''' Load the Mapping File 
    ''' </summary>
    Private Function LoadMap() As Boolean
        ' LoadMap rebuilds colNHWLPDMSLayers on every conversion, so a map from an earlier run
        ' does not carry over.
        If lstMappingFiles.SelectedIndex = -1 Then Return False
        Dim sErrors As String = ""
        colNHWLPDMSLayers.Clear()
        Dim sFileName As String = "c:\NHWLDATA\ACAD\PDMS Mapping Files\" & lstMappingFiles.Text
        Dim sLine As String
        Try
            ' File number 1 is used for the whole read and released by FileClose after the loop.
            FileOpen(1, sFileName, OpenMode.Input)
        Catch ex As Exception
            MsgBox("Unable to Find File '" & sFileName & "'!")
            Return False
        End Try

        Dim iLine As Integer = 0
        While Not EOF(1)
            Dim layerMap As PDMSLayer
            sLine = LineInput(1)
            ' Tabs become spaces, runs of spaces collapse to one and the line is trimmed, so
            ' fields can be separated by any mix of whitespace.
            sLine = Replace(sLine, vbTab, " ")
            While InStr(sLine, "  ")
                sLine = Replace(sLine, "  ", " ")
            End While
            iLine += 1
            sLine = Trim(sLine)
            '$ skips over a Comment Line
            If Mid(sLine, 1, 1) <> "$" Then
                ' Example: "A,B LAYER1 7 DASHED" gives PDMS names "A,B", layer "LAYER1", color "7"
                ' and linetype "DASHED". Fields after the fourth are ignored.
                Dim slines() As String = Split(sLine, " ")
                If UBound(slines) < 3 Then
                    sErrors &= vbTab & "Invalid Number of Elements on Line No. " & iLine & vbCrLf
                ElseIf Not IsNumeric(slines(2)) Then
                    sErrors &= vbTab & "Invalid Color Number on Line No. " & iLine & vbCrLf
                Else
                    Dim layers() As String = Split(slines(0), ",")
                    ' The color is only checked for being numeric here; CreateLayers handles
                    ' values outside 0 to 255.
                    layerMap = New PDMSLayer(slines(1), CShort(slines(2)), slines(3))
                    For Each sPDMSLayer As String In layers
                        Try
                            ' Collection.Add throws on a key that is already present, comparing
                            ' keys without regard to case. The first mapping for that name is kept
                            ' and the duplicate is logged.
                            colNHWLPDMSLayers.Add(layerMap, sPDMSLayer)
                        Catch ex As Exception
                            sErrors &= vbTab & "You Can Only List a PDMS Layer[" & sPDMSLayer & "] One Time. Duplicate Found Line No. " & iLine & vbCrLf
                        End Try
                    Next
                End If

            End If


        End While
        FileClose(1)

        ' Any error in the file rejects the whole map, and butConvert_Click then stops before
        ' AutoCAD is started.
        If sErrors <> "" Then
            MsgBox("Errors Reading PDMS Layer Mapping File [" & sFileName & "] as Follows:" & vbCrLf & sErrors)
            Return False
        Else
            Return True
        End If

    End Function

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.lstMappingFiles.Items.Clear()
        ' Dir returns file names only, and LoadMap later joins the chosen name back onto this same
        ' folder.
        Dim sfile As String = Dir("c:\NHWLDATA\ACAD\PDMS Mapping Files\*.txt")
        Do While sfile <> ""
            Me.lstMappingFiles.Items.Add(sfile)
            sfile = Dir()
        Loop
        If lstMappingFiles.Items.Count > 0 Then
            lstMappingFiles.SelectedIndex = 0
        End If
        Folder.Checked = True
    End Sub
    Private Sub DoDrawing(ByRef sLog As String, ByRef sSaveFile As String)
        If sLog <> "" Then sLog &= vbCr & vbCrLf
        ' Log blocks for successive drawings in a batch are separated by the blank line that is
        ' added above.
        sLog = sLog & "Converting File: [" & Me.ThisDrawing.Name & "] on " & Format(Now, "dd/MM/yyyy") & " at " & Format(Now, "hh:mm:ss") & vbCrLf

        Dim sResultString As String

        ' Std layers
        sResultString = CreateLayers(True)
        ' CreateLayers runs before PDMStoRALVIZO, so the target layers already exist when entities
        ' are moved onto them.
        If sResultString <> "" Then sLog &= vbCr & "Layer Creation Errors as Follows:" & vbCrLf & sResultString

        ' Create Text Style
        MakeTextStyle(ThisDrawing, "SIMPLEX", "simplex.shx", 0.0, 1)

        Dim dsf As Double = 1
        Dim dScaleFactor As Double = dsf
        sResultString = PDMStoRALVIZO("NHWLPLOTSCALE:", dScaleFactor)
        ' The factor starts at 1 and changes only if a plot-scale note was found, so this line is
        ' logged only when a note was read.
        If dsf <> dScaleFactor Then sLog &= vbCr & vbTab & "Set PlotScale to " & dScaleFactor & vbCrLf
        If sResultString <> "" Then sLog &= vbCr & sResultString & vbCrLf

        ' Scale Drawing
        Me.ThisDrawing.SetVariable("DIMSCALE", dScaleFactor)
        ' Example: a factor of 10 gives DIMSCALE 10 and LTSCALE 50.
        Me.ThisDrawing.SetVariable("LTSCALE", dScaleFactor * 5)

        ' Scales every entity about the origin through a LISP command string, using the factor
        ' found in the text note.
        Me.ThisDrawing.SendCommand("(command ""scale"" ""all"" """" ""0,0"" " & dScaleFactor & ")" & vbCr)

        Me.ThisDrawing.PurgeAll()
        Me.AcadApp.ZoomExtents()
        sLog &= vbCrLf & vbTab & "Scaled Drawing Entites by:" & dScaleFactor & vbCrLf

        ' Save Drawing
        Dim sEnding As String
        ' Example: an empty name with "C:\dxfs\a.dxf" open gives "C:\dxfs\a.dwg". A drawing that
        ' does not end in .DXF gets no name and is not saved.
        If sSaveFile = "" Then
            sEnding = UCase(Me.ThisDrawing.FullName)
            If sEnding Like "*.DXF" Then
                sSaveFile = Mid(Me.ThisDrawing.FullName, 1, (Len(Me.ThisDrawing.FullName) - 4)) & ".dwg"
            End If
        End If
        If sSaveFile <> "" Then
            Try
                Me.ThisDrawing.SaveAs(sSaveFile, AcSaveAsType.ac2007_dwg)
                sLog &= vbTab & "Saved File as [" & sSaveFile & "]" & vbCrLf
            Catch ex As Exception
                sLog &= vbTab & "Unable to Save File [" & sSaveFile & "] Because of " & ex.Message & vbCr
            End Try
        End If
        sLog = sLog & "** End of Log for [" & Me.ThisDrawing.FullName & "] **"
        ' Changes have already been written by SaveAs, or they are dropped here; the next drawing
        ' can then become active.
        Me.ThisDrawing.Close(False)
    End Sub

    Private Function CreateLayers(ByRef bCode As Boolean) As String
        Dim sDebug As String = ""

        Dim slayer As String
        ' A mapping listed under several PDMS names is visited once per name, so its layer is set
        ' up again each time with the same values.
        For i As Short = 1 To colNHWLPDMSLayers.Count
            Dim layerMap As PDMSLayer = colNHWLPDMSLayers.Item(i)
            'Add the required layers
            slayer = layerMap.layername

            'Check Color
            Dim ncolorIndex As Short = layerMap.color
            ' A color index outside 0 to 255 is logged and replaced with index 3 so that layer
            ' creation can go on.
            If ncolorIndex < 0 Or ncolorIndex > 255 Then
                sDebug &= "Layer """ & slayer & """ Has Bad Color Number (" & layerMap.color.ToString & ")!" & vbCrLf
                ncolorIndex = 3
            End If

            ' Get Line Type
            Dim sLineType As String = layerMap.linetype

            ' Try to Create Layer
            Dim oLayer As Autodesk.AutoCAD.Interop.Common.AcadLayer
            Try
                ' Item throws when the layer is missing, and the Catch then adds it. This
                ' get-or-add pattern is repeated for selection sets and text styles.
                oLayer = Me.ThisDrawing.Layers.Item(slayer)
            Catch ex As Exception
                oLayer = Me.ThisDrawing.Layers.Add(slayer)
            End Try
            oLayer.color = ncolorIndex

            ' Try to Set LineTye
            Try
                oLayer.Linetype = sLineType
            Catch ex As Exception
                ' If the linetype is not yet in the drawing, it is loaded from acad.lin. If that
                ' also fails, the layer falls back to CONTINUOUS.
                Try
                    Me.ThisDrawing.Linetypes.Load(sLineType, "acad.lin")
                    oLayer.Linetype = sLineType
                Catch ex2 As Exception
                    oLayer.Linetype = "CONTINUOUS"
                End Try
            End Try
        Next

        Return sDebug
    End Function

    Private Function PDMStoRALVIZO(ByRef sScaleTextCode As String, ByRef dScaleFactor As Double) As String
        Dim BadLayerColl As New Collection
        Me.AcadApp.Visible = False
        Debug.Print(sScaleTextCode)
        Dim oBadLayer As BadLayer
        Dim i As Short
        Dim sLayer As String
        Dim sDebug As String = ""

        ' Create SelectionSet
        Dim oSelectionSet As Autodesk.AutoCAD.Interop.AcadSelectionSet
        Try
            ' The named selection set is reused if it exists, and Select with acSelectionSetAll
            ' fills it with every entity in the drawing.
            oSelectionSet = Me.ThisDrawing.SelectionSets.Item("RALVIZO_PDMS_CONVERT")
        Catch ex As Exception
            oSelectionSet = Me.ThisDrawing.SelectionSets.Add("RALVIZO_PDMS_CONVERT")
        End Try

        ' Put Objects in SelectionSet
        oSelectionSet.Select(AcSelect.acSelectionSetAll)
        For Each obj As Autodesk.AutoCAD.Interop.Common.AcadEntity In oSelectionSet
            ' Set Layer To New Name
            sLayer = obj.Layer
            Try
                ' The entity's current layer name is used as the map key, and a missing key throws
                ' into the Catch. In that case the entity keeps its layer and is counted as
                ' unknown.
                Dim pdms As PDMSLayer = colNHWLPDMSLayers.Item(sLayer)
                sLayer = pdms.layername
            Catch ex As Exception
                Dim bFound As Boolean = False
                For j As Short = 1 To BadLayerColl.Count
                    oBadLayer = BadLayerColl.Item(j)
                    If sLayer = oBadLayer.layername Then
                        oBadLayer.Add()
                        ' The found entry is removed here and added again after the loop under the
                        ' same key, because Add would throw if the key were still present.
                        BadLayerColl.Remove(sLayer)
                        bFound = True
                        Exit For
                    End If
                Next
                If Not bFound Then
                    oBadLayer = New BadLayer(sLayer)
                    oBadLayer.Add()
                End If
                BadLayerColl.Add(oBadLayer, sLayer)
            End Try


            obj.Layer = sLayer
            obj.Linetype = "ByLayer"
            ' Set Text Style and Chage Scale Factors
            If TypeOf obj Is Autodesk.AutoCAD.Interop.Common.AcadText Then
                Dim objText As Autodesk.AutoCAD.Interop.Common.AcadText = obj
                objText.StyleName = "Simplex"
                objText.ScaleFactor = 0.7
                ' sLayer is reused for the text contents only after the entity's layer has been
                ' assigned above.
                sLayer = objText.TextString

                ' Get ScaleFactor
                If sLayer Like sScaleTextCode & "*" AndAlso IsNumeric(Mid(sLayer, Len(sScaleTextCode) + 1)) Then
                    ' The plot-scale note holds a value after the code prefix, divided by 25.4
                    ' here; "NHWLPLOTSCALE:254" gives 10. When several text entities match, the
                    ' last one visited sets the factor. A note whose text after the prefix is not
                    ' a number is skipped.
                    dScaleFactor = Mid(sLayer, Len(sScaleTextCode) + 1) / 25.4
                End If
            ElseIf TypeOf obj Is Autodesk.AutoCAD.Interop.Common.AcadLWPolyline Then
                Dim lwPLine As Autodesk.AutoCAD.Interop.Common.AcadLWPolyline = obj
                lwPLine.ConstantWidth = 0.0#
            ElseIf TypeOf obj Is Autodesk.AutoCAD.Interop.Common.AcadPolyline Then
                Dim pLine As Autodesk.AutoCAD.Interop.Common.AcadPolyline = obj
                pLine.ConstantWidth = 0.0#
            End If
        Next

        If BadLayerColl.Count > 0 Then
            For i = 1 To BadLayerColl.Count
                ' Each pass reads and removes the first entry, which drains the collection in
                ' order.
                oBadLayer = BadLayerColl.Item(1)
                sDebug &= vbTab & "Found " & oBadLayer.count.ToString & " Entities on Unkown PDMS Layer """ & oBadLayer.layername & """" & vbCrLf
                BadLayerColl.Remove(1)
            Next
        End If
        ' This count is every entity in the selection set, whether or not its layer was mapped.
        sDebug &= vbCr & vbTab & "Processed (" & oSelectionSet.Count & ") Entities"
        Return sDebug
    End Function

    ''' <summary>
    ''' Create AutoCAD Text Style
    ''' </summary>
    Public Sub MakeTextStyle(ByRef aDoc As AcadDocument, ByRef sTSName As String, ByRef sTFont As String, ByRef dH As Double, ByRef dTW As Double)
        ' Set TextStyle
        Dim oTextStyle As Autodesk.AutoCAD.Interop.Common.AcadTextStyle
        Try
            ' An existing style is updated in place, so DoDrawing's values replace what the
            ' drawing had.
            oTextStyle = aDoc.TextStyles.Item(sTSName)
        Catch ex As Exception
            oTextStyle = aDoc.TextStyles.Add(sTSName)
        End Try
        oTextStyle.fontFile = sTFont
        oTextStyle.Height = dH
        oTextStyle.Width = dTW
    End Sub
    Private Sub butFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butFile.Click
        FileBrowser.ShowDialog()
        Me.lblFileName.Text = FileBrowser.FileName
    End Sub

    Private Sub butConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butConvert.Click
        Dim sLog As String = ""
        If lstMappingFiles.SelectedIndex > -1 Then
            If Not LoadMap() Then Return
        Else
            MsgBox("You Must Have at Least 1 PDMSLayerMap File!")
            Return
        End If
        Me.Hide()
        ' Open AutoCad
        Me.StartAutoCADSession()
        ' Verify AutoCAD is running
        If AcadApp Is Nothing Then
            MsgBox("DXFtoDWG Unable to Launch AutoCad!")
            Me.Show()
            Return
        End If

        ' The backslash is added so that Dir patterns and opened paths can be built by simple
        ' joining.
        Dim sFolder As String = Me.lblsfolder.Text & "\"
        If CDwg.Checked Then
            ' Open file to convert
            Try
                ' The file is opened read-only, and DoDrawing saves the result under a new .dwg
                ' name.
                AcadApp.Documents.Open(lblFileName.Text, True)
            Catch ex As Exception
                MsgBox("Unable to Open File '" & lblFileName.Text & "'!")
                Me.Show()
                AcadApp.Quit()
                Return
            End Try
            DoDrawing(sLog, "")
        Else
            ' Verify Valid Folder Here 
            If Dir(lblsfolder.Text, vbDirectory) = "" Then
                MsgBox("Invalid Source Folder Selected!", , "DXFtoDWG Batch Error")
                Me.Show()
                AcadApp.Quit()
                Return

            End If
            Dim sFile, sSaveFile As String
            sSaveFile = ""
            ' DoDrawing never calls Dir, so calling Dir() with no arguments keeps walking the same
            ' listing. Each drawing is closed before the next one opens.
            sFile = Dir(sFolder & "*.dxf")
            Do While sFile <> ""
                ' Open file to convert

                AcadApp.Documents.Open((sFolder & sFile), True)
                DoDrawing(sLog, "")
                sFile = Dir()
            Loop
        End If
        Results.txtResults.Text = sLog
        Results.Show()
        Me.Show()
        ' The Results form is shown before AutoCAD quits, so the log survives the end of the
        ' session.
        AcadApp.Quit()
    End Sub


End Class
