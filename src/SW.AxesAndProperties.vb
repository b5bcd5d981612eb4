' Gear-geometry and SolidWorks helpers that share module state with other parts of the SW module.
' getMittelpunkt solves for a circle centre from the stored involute end points. settgltempaxis
' and setbacktgltempaxis save and later restore the temporary-axes display setting through the
' swDisplayTemporaryAxestoggle field, so they must be called in that order. getaxis builds a
' reference axis from two named planes. SetProdProperty makes sure a drawing is open, asks for an
' insert point and places a table between getpreftoggle and setpreftoggle.
Imports SldWorks
Imports SwConst

Partial Module SW
    ''' <summary>
    ''' Finds a point at distance rho_ao*m from both involute end points, with x mirrored. It writes
    ''' X and Y into array(0) and array(1), so the caller must pass an array with at least two
    ''' elements.
    ''' </summary>
    Private Sub getMittelpunkt(ByRef array As Double())
        'Schnittpunkt der beiden Graden finden
        Dim rho_ao As Double = Allgemeines.gear.rho_ao * Allgemeines.gear.m
        Dim V0x As Double = Allgemeines.gear.StartKonstruierteEvolvente.x * -1
        Dim V0y As Double = Allgemeines.gear.StartKonstruierteEvolvente.y
        Dim V1x As Double = Allgemeines.gear.EndeKonstruierteEvolvente.x * -1
        Dim V1y As Double = Allgemeines.gear.EndeKonstruierteEvolvente.y
        Dim v0xq As Double = V0x ^ 2
        Dim v0yq As Double = V0y ^ 2
        Dim v1xq As Double = V1x ^ 2
        Dim v1yq As Double = V1y ^ 2
        ' The two equal-distance conditions reduce to the line a = -b*X + c*Y, which is the
        ' perpendicular bisector of V0 and V1.
        Dim a As Double = v0xq + v0yq - v1xq - v1yq
        Dim b As Double = -2 * V0x + 2 * V1x
        Dim c As Double = 2 * V0y - 2 * V1y
        ' Putting Y = (a + b*X)/c into the circle of radius rho_ao around V0 gives d*X² + e*X + f
        ' = 0. If V0y equals V1y, then c is 0 and these Double divisions give Infinity or NaN
        ' instead of raising an error.
        Dim d As Double = 1 + ((b / c) * (b / c))
        Dim e As Double = -2 * V0x - 2 * V0y * (b / c) + 2 * (a / c) * (b / c)
        Dim f As Double = v0xq + v0yq - 2 * V0y * (a / c) + (a / c) * (a / c) - (rho_ao * rho_ao)

        Dim p = e / d
        Dim q = f / d

        ' The p-q formula with the minus root picks the solution with the smaller X. If the end
        ' points are more than 2*rho_ao apart, the radicand is negative and Sqrt returns NaN.
        Dim X As Double = (-1 * (p / 2)) - (System.Math.Sqrt(((p / 2) * (p / 2)) - q))
        Dim Y As Double = (a / c) + (b * X / c)
        array(0) = X
        array(1) = Y
    End Sub

    Private Sub settgltempaxis(ByRef Part1)
        If Not (Part1 Is Nothing) Then
            ' The user's current setting is stored here so that setbacktgltempaxis can restore it.
            ' A second call before the restore would overwrite the saved value.
            swDisplayTemporaryAxestoggle = Part1.GetUserPreferenceToggle(swConst.swUserPreferenceToggle_e.swDisplayTemporaryAxes)
            Part1.SetUserPreferenceToggle(swConst.swUserPreferenceToggle_e.swDisplayTemporaryAxes, True)
        End If
    End Sub
    Private Sub setbacktgltempaxis(ByRef Part1 As SldWorks.ModelDoc2)
        If Not (Part1 Is Nothing) Then
            Part1.SetUserPreferenceToggle(swConst.swUserPreferenceToggle_e.swDisplayTemporaryAxes, swDisplayTemporaryAxestoggle)
        End If
    End Sub
    Private Function getaxis(ByRef Part1 As SldWorks.ModelDoc2, ByRef plane1 As String, ByRef plane2 As String) As Object
        On Error GoTo FEHLER
        Dim aktFeature As Object = Nothing
        Dim axis As Object = Nothing
        Dim nochAktives As Object
        Dim SuccessSelPlane As Boolean
        Dim valOut As Integer
        nochAktives = Nothing
        SuccessSelPlane = Part1.Extension.SelectByID2(plane1, "PLANE", 0.0, 0.0, 0.0, False, valOut, Nothing, 0)
        ' The True argument appends plane2 to the selection, so InsertAxis2 sees both planes.
        SuccessSelPlane = Part1.Extension.SelectByID2(plane2, "PLANE", 0.0, 0.0, 0.0, True, valOut, Nothing, 0)

        SuccessSelPlane = Part1.InsertAxis2(True)
        If SuccessSelPlane = True Then
            aktFeature = Part1.FirstFeature
            ' Walks the feature tree up to the rollback bar and keeps the last active feature,
            ' which is taken to be the axis just inserted.
            Do Until aktFeature Is Nothing
                If aktFeature.IsRolledBack = True Then
                    Exit Do
                Else
                    nochAktives = aktFeature
                End If
                aktFeature = aktFeature.GetNextFeature
            Loop
            ' Anything other than a reference axis is discarded, so callers get either an axis or
            ' Nothing.
            If Not nochAktives.GetTypeName = "RefAxis" Then
                nochAktives = Nothing
            End If
        End If
        Return nochAktives
' Any runtime error lands here, shows a message and the function then returns Nothing.
FEHLER:
        MsgBox(lang.getText("msg_noAxisfound"), MsgBoxStyle.OkOnly, msgboxHeadline)
    End Function
    Public Sub SetProdProperty(ByRef type As Integer)
        Dim drawing As DrawingDoc = Nothing
        Dim Model As ModelDoc2 = Nothing
        Dim templatePath As String = ""

        drawing = Nothing
        Dim x, y As Double
        If Not SWApp Is Nothing Then
            SWApp.Visible = True
        Else
            MsgBox(lang.getText("msg_swnotfound"), MsgBoxStyle.OkOnly, msgboxHeadline)
            Exit Sub
        End If
        Model = SWApp.ActiveDoc
        If Not Model Is Nothing Then
            ' If the active document is not a drawing, a new A-size drawing is created from the
            ' default drawing template.
            If Not Model.GetType = swDocumentTypes_e.swDocDRAWING Then
                Model = Nothing
                templatePath = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplateDrawing)
                Model = (SWApp.NewDocument(templatePath, swDwgPaperSizes_e.swDwgPaperAsize, 0, 0))
            End If
        Else
            templatePath = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplateDrawing)
            Model = (SWApp.NewDocument(templatePath, swDwgPaperSizes_e.swDwgPaperAsize, 0, 0))
        End If

        If Model Is Nothing Then
            MsgBox(lang.getText("err_drawing") & vbNewLine & lang.getText("err_template") & " " & templatePath, MsgBoxStyle.OkOnly, msgboxHeadline)
            Exit Sub
        End If

        Try

            If Not SWApp Is Nothing Then
                getpreftoggle()
            End If

            If Not Model Is Nothing Then
                drawing = SWApp.ActiveDoc
                getselpoint(Model, x, y, lang.getText("select_insert_point"))
                makeTable(drawing, x, y, type)
                ' The table type is passed through unchanged to makeTable. The insert point comes
                ' from the user's pick.
                Model.ForceRebuild3(True)

            End If
        Catch ex As Exception
            MsgBox("Error: " & Err.Description & ", Errornummer: " & Err.Number, , msgboxHeadline)
        Finally
            ' Restores the preferences saved by getpreftoggle even when placing the table fails.
            setpreftoggle()
        End Try
        If Not Model Is Nothing Then
            ' Releases the COM references so the runtime does not hold the documents open.
            If System.Runtime.InteropServices.Marshal.IsComObject(Model) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Model)
            Model = Nothing
        End If
        If Not drawing Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(drawing) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(drawing)
            drawing = Nothing
        End If
    End Sub
    
    Private Function getprop(ByRef name As String, ByRef drawing As Object) As String
        Return drawing.CustomInfo2("", name)
    End Function
    Private Function newSelectionNotify() As Integer
        ' Only sets the module-level klickpoint flag. The False return value converts to 0.
        klickpoint = True
        Return False
    End Function
End Module
